' Handles the mouse-up on the piece triangle58_5 among the pieces held in Panel1. The right button
' swaps it for triangle58_6. Any other release tries to snap it onto an already placed piece.
' Three cases are tried in a fixed order: anchor on its left, anchor on its right, then anchor
' below. Each case checks the value couleur_triangle leaves in couleur, pulls a number from
' chiffrage, looks at the piece's other neighbours and refuses a spot already taken by another
' odd-numbered piece. A success opens a calculseul form with one arithmetic row per matched
' neighbour and bumps compteurtriangle, while any refusal sends the piece to triangle58_2's
' position.
Imports System.Math

Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The handler talks to couleur_triangle and chiffrage only through class-level fields: it
    ''' writes couleur1 or chiffre, makes the call, then reads couleur or chiffred, chiffreg or
    ''' chiffreh. Each key must therefore be set just before its call, and each result copied out
    ''' before the next call overwrites it. The checks below also assume every placed piece sits on
    ''' exact 30-pixel horizontal and 53-pixel vertical offsets from its neighbours, because only
    ''' the first snap in each case allows slack.
    ''' </summary>
    Private Sub triangle58_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_5.MouseUpEvent

        ' Button 2 is the right button. It hides this piece and brings triangle58_6 to the front.
        ' The placement checks below do not run for triangle58_5 afterwards.
        If e.button = 2 Then
            triangle58_5.Visible = False
            triangle58_6.Visible = True
            triangle58_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. The right button has already left the handler
        ' above, so any other button runs the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' One form variable per placement case. Each form is created and shown only if its case
        ' snaps the piece, so on any drop at most one of them is ever used.
        Dim calculseul As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        ' These flags are shared fields, not locals, so they are cleared on every release. Without
        ' this, a snap from an earlier drop would leave trg1, trg2 or trg3 at 1 and open a form or
        ' bump the counter for a drop that matched nothing. The g, d and h flags record the anchor
        ' and the side and bottom neighbours for cases 1, 2 and 3.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for triangle58_5's own left, right and bottom sides, set fresh on every
        ' call. Each arithmetic row pairs one of them with the matching side value of a neighbour.
        ' In case 1, for example, chiffre1g goes with the anchor's "d" value, and chiffre1b goes
        ' with the bottom neighbour's "h" value.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 1
        ' Only even-suffix pieces (_2, _4, _6) can serve as anchors. The name for each of the 61 ×
        ' 3 = 183 combinations is built and compared with every direct child of Panel1, so a name
        ' missing from the panel simply never matches.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed, because this handler disables
                        ' a piece when it snaps. Anchors must also sit higher than one piece
                        ' height above socle1. For example, with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, only pieces with Top below 447 qualify.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters, so Mid from position 9 returns the
                            ' rest of the name. For triangle12_4 that is "12_4", which gives the
                            ' key "coul12_4d" for that piece's "d" side.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            ' The test below reads couleur, so couleur1 has to be set before this
                            ' call.
                            couleur_triangle()
                            ' Case 1 puts the anchor on triangle58_5's left, so the target spot is
                            ' the anchor's Left + 30 at the same Top, with up to 10 pixels of
                            ' slack in each direction. Example: anchor at (Left 200, Top 100) and
                            ' the piece dropped at (235, 95) gives 235 − 230 = 5 and 95 − 100 =
                            ' −5, both within ±10, so the piece snaps to (230, 100).
                            If triangle58_5.Top - ctrl.Top <= 10 And triangle58_5.Top - ctrl.Top >= -10 And triangle58_5.Left - (ctrl.Left + 30) <= 10 And triangle58_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" side only accepts couleur 3 or 4. A piece that
                                ' lands within tolerance of an anchor with any other value is
                                ' refused outright, and cases 2 and 3 are not tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage uses the same key that couleur_triangle used. Its
                                    ' result in chiffred is copied to chiffre2d right away because
                                    ' later chiffrage calls reuse the shared result fields.
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters: the neighbour and
                                    ' occupancy checks below compare positions with strict
                                    ' equality. Disabling the piece marks it as placed for the
                                    ' scans of later drops.
                                    triangle58_5.Top = ctrl.Top
                                    triangle58_5.Left = ctrl.Left + 30
                                    triangle58_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' Refusal path. The piece goes back to triangle58_2's position
                                    ' and the handler ends, so no form opens and the counter is
                                    ' not touched.
                                    triangle58_5.Top = triangle58_2.Top
                                    triangle58_5.Left = triangle58_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' These neighbour checks run only after a case-1 snap. They need exact positions because
        ' every placed piece was snapped onto exact offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                ' This neighbour sits on triangle58_5's right, so its left side
                                ' faces the piece and the "g" key is read.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right neighbour must sit exactly at Left + 30 and the same
                                ' Top. No tolerance is allowed, since both pieces are already
                                ' snapped.
                                If triangle58_5.Left + 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then
                                    ' A right neighbour's "g" side accepts 2 or 4. This is a
                                    ' different rule from the anchor's "d" side, which takes 3 or
                                    ' 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the form, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The snap above disabled the piece, so a refusal here
                                        ' re-enables it as well as moving it, which leaves it
                                        ' draggable again.
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        triangle58_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Checks the piece directly below: same Left, and Top exactly 53 pixels lower.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle58_5.Top + 53 = ctrl3.Top And triangle58_5.Left = ctrl3.Left Then
                                    ' Any value from 1 to 4 is accepted on an "h" side. Any other
                                    ' value, such as 0, refuses the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The bottom neighbour's value goes into chiffre4h. The
                                        ' third row of the form uses it, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        triangle58_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Occupancy check over the odd-suffix pieces (_1, _3, _5). It sits outside the trg1 test,
        ' so it runs on every non-right-button release. If the piece sits exactly on a placed odd
        ' piece even without a case-1 snap, the handler ends here and cases 2 and 3 are never
        ' tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled Then
                            ' After a snap triangle58_5 is itself disabled and would always match
                            ' its own position. The name test keeps it from refusing itself.
                            If triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5" Then
                                ' A refused piece is re-enabled so it can be picked up again.
                                triangle58_5.Enabled = True
                                triangle58_5.Top = triangle58_2.Top
                                triangle58_5.Left = triangle58_2.Left
                                triangle58_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next

        Next

        ' The form is created only when case 1 snapped. Its first row always pairs the anchor's
        ' "d" value with chiffre1g.
        If trg1 = 1 Then
            calculseul = New calculseul
            ' Show does not block, so the form is already on screen while the handler fills its
            ' fields below.
            calculseul.Show()
            ' operation selects the arithmetic shown on every row. 1 gives "+", 2 "-", 3 "x" and 4
            ' ":". For any other value the operands and signs of the rows are left as the form
            ' sets them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction and division put the larger operand first. With chiffre2d = 3
                    ' and chiffre1g = 8 the row reads "8 - 3". If the two are equal, the Else
                    ' branch puts chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calculseul.chiffre1.Text = chiffre2d
                        calculseul.chiffre2.Text = chiffre1g
                    Else
                        calculseul.chiffre1.Text = chiffre1g
                        calculseul.chiffre2.Text = chiffre2d
                    End If
                    calculseul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the timer. Rnd returns a value in [0, 1), so 2 *
                        ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. That decides which
                        ' operand of the multiplication is shown first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre1.Text = chiffre2d
                            calculseul.chiffre2.Text = chiffre1g
                        Else
                            calculseul.chiffre1.Text = chiffre1g
                            calculseul.chiffre2.Text = chiffre2d
                        End If
                        calculseul.signe1.Text = "x"
                    Else
                        ' Division uses the same larger-first order as subtraction, with ":" as
                        ' its sign.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul.chiffre1.Text = chiffre2d
                                calculseul.chiffre2.Text = chiffre1g
                            Else
                                calculseul.chiffre1.Text = chiffre1g
                                calculseul.chiffre2.Text = chiffre2d
                            End If
                            calculseul.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row is filled only when the right neighbour matched. It pairs that
            ' neighbour's "g" value (chiffre3g) with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul.chiffre3.Text = chiffre3g
                            calculseul.chiffre4.Text = chiffre1d
                        Else
                            calculseul.chiffre3.Text = chiffre1d
                            calculseul.chiffre4.Text = chiffre3g
                        End If
                        calculseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre3.Text = chiffre3g
                                calculseul.chiffre4.Text = chiffre1d
                            Else
                                calculseul.chiffre3.Text = chiffre1d
                                calculseul.chiffre4.Text = chiffre3g
                            End If
                            calculseul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul.chiffre3.Text = chiffre3g
                                    calculseul.chiffre4.Text = chiffre1d
                                Else
                                    calculseul.chiffre3.Text = chiffre1d
                                    calculseul.chiffre4.Text = chiffre3g
                                End If
                                calculseul.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' The third row is filled only when the bottom neighbour matched. It pairs chiffre4h
            ' with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre5.Text = chiffre4h
                                calculseul.chiffre6.Text = chiffre1b
                            Else
                                calculseul.chiffre5.Text = chiffre1b
                                calculseul.chiffre6.Text = chiffre4h
                            End If
                            calculseul.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calculseul.chiffre5.Text = chiffre4h
                                    calculseul.chiffre6.Text = chiffre1b
                                Else
                                    calculseul.chiffre5.Text = chiffre1b
                                    calculseul.chiffre6.Text = chiffre4h
                                End If
                                calculseul.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Rows with no neighbour show "/" in every box, and their result box is disabled so it
            ' cannot be filled in.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. A single extra row
            ' keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets the prefix
            ' nombrechiffre followed by " x". Rows shown as "/" keep their labels unchanged,
            ' except that the first row always gets them.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Case 2 is tried only if case 1 did not snap. Here the anchor is on triangle58_5's right.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is on the piece's right, so its left side ("g") faces
                                ' triangle58_5.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is the anchor's Left − 30 at the same Top, with ±10
                                ' pixels of slack. Example: anchor at (200, 100) and the piece
                                ' dropped at (165, 108) gives 165 − 170 = −5 and 8, so it snaps to
                                ' (170, 100).
                                If triangle58_5.Top - ctrl.Top <= 10 And triangle58_5.Top - ctrl.Top >= -10 And triangle58_5.Left - (ctrl.Left - 30) <= 10 And triangle58_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's "g" side accepts 2 or 4, the same rule as the
                                    ' right neighbour in case 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_5.Top = ctrl.Top
                                        triangle58_5.Left = ctrl.Left - 30
                                        triangle58_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Looks for a neighbour exactly 30 pixels to the left at the same Top. Its "d" side
            ' must be 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_5.Left - 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' A refusal re-enables the piece, since the case-2
                                            ' snap disabled it.
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The bottom-neighbour check is the same as in case 1, including the 53-pixel offset
            ' and the 1-to-4 range. It fills chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle58_5.Top + 53 = ctrl3.Top And triangle58_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check repeats with the position from case 2. It runs whenever case 1
            ' failed, even if case 2 did not snap either, so a match ends the handler before case
            ' 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then
                                If triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5" Then
                                    triangle58_5.Enabled = True
                                    triangle58_5.Top = triangle58_2.Top
                                    triangle58_5.Left = triangle58_2.Left
                                    triangle58_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' The second form pairs the anchor's "g" value (chiffre2g) with chiffre1d. The operand
            ' order and sign rules are the same as in the first form.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row holds the left neighbour's "d" value and chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul2.chiffre3.Text = chiffre3d
                                        calculseul2.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul2.chiffre3.Text = chiffre1g
                                        calculseul2.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row holds the bottom neighbour's value and chiffre1b, the same pairing
                ' as in case 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul2.chiffre5.Text = chiffre4h
                                calculseul2.chiffre6.Text = chiffre1b
                            Else
                                calculseul2.chiffre5.Text = chiffre1b
                                calculseul2.chiffre6.Text = chiffre4h
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4h
                                    calculseul2.chiffre6.Text = chiffre1b
                                Else
                                    calculseul2.chiffre5.Text = chiffre1b
                                    calculseul2.chiffre6.Text = chiffre4h
                                End If
                                calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul2.chiffre5.Text = chiffre4h
                                        calculseul2.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1b
                                        calculseul2.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing rows are blanked and disabled exactly as for the first form. The total
                ' box is disabled only when both extra rows are missing.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The labels get the nombrechiffre prefix, following the same rule as the first
                ' form.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Case 3 runs only when neither side case snapped. It looks for an anchor directly below
        ' triangle58_5.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor lies below the piece, so its top side uses the "h"
                                ' key.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is the anchor's Top − 53, at the same Left, with
                                ' ±10 pixels of slack. Example: anchor at Top 300 and the piece at
                                ' Top 250 gives 250 − 300 + 53 = 3, so the piece snaps to Top 247.
                                If triangle58_5.Top - ctrl.Top + 53 <= 10 And triangle58_5.Top - ctrl.Top + 53 >= -10 And triangle58_5.Left - ctrl.Left <= 10 And triangle58_5.Left - ctrl.Left >= -10 Then
                                    ' Any value from 1 to 4 is accepted, as for every other "h"
                                    ' side in this handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle58_5.Top = ctrl.Top - 53
                                        triangle58_5.Left = ctrl.Left
                                        ' The snap disables the piece. That is why every later
                                        ' refusal in this case re-enables it.
                                        triangle58_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle58_5.Top = triangle58_2.Top
                                        triangle58_5.Left = triangle58_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' With the anchor below, side neighbours are checked on both sides. The left one must
            ' offer a "d" value of 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_5.Left - 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The right neighbour's "g" side must be 2 or 4. This check also sets trd3, so either
            ' side neighbour switches on the second row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_5.Left + 30 = ctrl3.Left And triangle58_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle58_5.Top = triangle58_2.Top
                                            triangle58_5.Left = triangle58_2.Left
                                            triangle58_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The occupancy check repeats with the position from case 3. It runs even if case 3
            ' did not snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then
                                If triangle58_5.Top = ctrl4.Top And triangle58_5.Left = ctrl4.Left And ctrl4.Name <> "triangle58_5" Then
                                    triangle58_5.Enabled = True
                                    triangle58_5.Top = triangle58_2.Top
                                    triangle58_5.Left = triangle58_2.Left
                                    triangle58_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next

            Next
            ' The third form's first row pairs the anchor's "h" value (chiffre2h) with chiffre1b.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calculseul3.chiffre1.Text = chiffre2h
                            calculseul3.chiffre2.Text = chiffre1b
                        Else
                            calculseul3.chiffre1.Text = chiffre1b
                            calculseul3.chiffre2.Text = chiffre2h
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2h
                                calculseul3.chiffre2.Text = chiffre1b
                            Else
                                calculseul3.chiffre1.Text = chiffre1b
                                calculseul3.chiffre2.Text = chiffre2h
                            End If
                            calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculseul3.chiffre1.Text = chiffre2h
                                    calculseul3.chiffre2.Text = chiffre1b
                                Else
                                    calculseul3.chiffre1.Text = chiffre1b
                                    calculseul3.chiffre2.Text = chiffre2h
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' The second row reads chiffre3d and chiffre1g. trd3 is set by either side check
                ' above.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul3.chiffre3.Text = chiffre3d
                                        calculseul3.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul3.chiffre3.Text = chiffre1g
                                        calculseul3.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The third row follows the same layout, using chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul3.chiffre5.Text = chiffre4h
                                calculseul3.chiffre6.Text = chiffre1b
                            Else
                                calculseul3.chiffre5.Text = chiffre1b
                                calculseul3.chiffre6.Text = chiffre4h
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4h
                                    calculseul3.chiffre6.Text = chiffre1b
                                Else
                                    calculseul3.chiffre5.Text = chiffre1b
                                    calculseul3.chiffre6.Text = chiffre4h
                                End If
                                calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul3.chiffre5.Text = chiffre4h
                                        calculseul3.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1b
                                        calculseul3.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                ' On this path trh3 keeps the 0 written at the start of the handler, so the third
                ' row is filled with "/" and disabled. The total stays enabled whenever trd3 is 1.
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The labels get the nombrechiffre prefix, following the same rule as the other
                ' two forms.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The three cases exclude each other, because each later case runs only when the earlier
        ' ones failed. So the counter rises by exactly one per accepted drop, and compteur shows
        ' the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor matched, so the piece goes back to triangle58_2's position. Enabled is not
        ' changed here, because no snap disabled it on this drop.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_5.Top = triangle58_2.Top
            triangle58_5.Left = triangle58_2.Left

        End If
    End Sub

End Class
