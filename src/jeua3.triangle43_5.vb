' Handles the release of the draggable triangle43_5 piece on Panel1. It tries to snap the piece
' beside or above a triangle that is already placed, and checks that the colour codes of the
' touching edges are accepted. When a snap succeeds, it opens a calculseul form filled with one
' number pair for each matched edge. Three placements are tried in a fixed order, each only if the
' earlier ones failed: to the right of a neighbour (trg1), to its left (trg2), then above it
' (trg3). Values pass into and out of couleur_triangle and chiffrage through shared variables, so
' each input must be set just before its call. A rejected drop sends the piece back to
' triangle43_2's position.
Imports quaderen.Module2
Imports System.Windows.Forms
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every flag and edge value this handler relies on lives outside it, so the handler resets
    ''' them itself before judging the current drop. The outcome depends only on control positions,
    ''' Enabled states and the shared operation settings.
    ''' </summary>
    Private Sub triangle43_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_5.MouseUpEvent

        ' After the swap to triangle43_6, the handler leaves and runs none of the placement checks
        ' against triangle43_5's position.
        If e.button = 2 Then
            triangle43_5.Visible = False
            triangle43_6.Visible = True
            ' BringToFront draws triangle43_6 above any overlapping controls in the panel, so the
            ' swapped-in piece is not hidden behind a neighbour at the same spot.
            triangle43_6.BringToFront()
            Exit Sub
        End If

        ' cette ligne sert a verifier que la souris ne reste pas cliquer
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' These nine flags are not local to this handler, so they are cleared on every drop.
        ' Without this, a match left over from an earlier drop would make the later blocks open a
        ' calculseul form or raise the counter even though nothing snapped now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge numbers of this piece. chiffre1g is paired with a neighbour's d edge,
        ' chiffre1d with a g edge, and chiffre1b with an h edge, in whichever form row the
        ' matching neighbour fills.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 3

        ' First attempt: find a placed neighbour so that this piece lands 30 px to its right. Only
        ' names with the even suffixes 2, 4 and 6 are scanned, from triangle1_2 to triangle61_6.
        ' That is 183 names, and each one is compared against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is disabled, which is how this handler
                        ' marks a piece once it has snapped. Its Top must also lie above
                        ' socle1.Top minus one triangle height, so pieces resting near socle1 are
                        ' ignored as neighbours.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d", the key for that neighbour's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is fed through couleur1, and the test below reads
                            ' couleur afterwards. couleur1 must therefore be assigned just before
                            ' this call, or the code of an earlier edge would be judged.
                            couleur_triangle()
                            ' This is a snap window of plus or minus 10 px on both axes around the
                            ' spot 30 px right of the neighbour. Example: neighbour at Left 100,
                            ' Top 200 and piece at Left 135, Top 195 give 5 and -5, so the piece
                            ' matches and moves to Left 130, Top 200.
                            If triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10 _
                         And triangle43_5.Left - (ctrl.Left + 30) <= 10 _
                        And triangle43_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted on the neighbour's d edge. Any
                                ' other code inside the snap window rejects the whole drop, not
                                ' just this neighbour.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is driven by the key placed in chiffre, and its
                                    ' result is read back from chiffred. That result is kept in
                                    ' chiffre2d for the first row of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The coordinates are set exactly because the later neighbour
                                    ' and overlap checks compare with = and have no tolerance. A
                                    ' piece left a few pixels off would never meet them.
                                    triangle43_5.Top = ctrl.Top
                                    triangle43_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same marker the
                                    ' loops use to recognise neighbours. Later drops of other
                                    ' pieces can then snap to this one.
                                    triangle43_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour: the piece returns to triangle43_2's
                                    ' position and the handler leaves. No form opens and the
                                    ' counter stays unchanged.
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' With the piece snapped, look for a second placed triangle exactly 30 px to its right on
        ' the same Top. Its g edge faces this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works here because the snap set exact
                                ' coordinates. A piece snapped at Left 130, Top 200 matches a
                                ' triangle at Left 160, Top 200 only.
                                If triangle43_5.Left + 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then

                                    ' Codes 1 and 4 are accepted on a g edge. Otherwise the snap
                                    ' is undone: the piece goes home, is re-enabled after having
                                    ' been disabled at the snap, and the handler leaves.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in the second form
                                        ' row, and trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Third check: a placed triangle exactly 53 px below the piece with the same Left. Its h
        ' edge is paired with chiffre1b in the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_5.Top + 53 = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 is accepted on an h edge. Any other
                                    ' value undoes the snap and leaves.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h also holds the third-row value for the other
                                        ' two placements, so only the block that ran on this drop
                                        ' sets it.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Overlap check on the odd suffixes 1, 3 and 5. If the piece shares exact Top and Left
        ' with another disabled triangle, the drop is undone. The name test stops the piece from
        ' matching itself, because triangle43_5 has an odd suffix and may already be disabled by
        ' the snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And
                        ctrl4.Name <> "triangle43_5" Then
                                triangle43_5.Enabled = True
                                triangle43_5.Top = triangle43_2.Top
                                triangle43_5.Left = triangle43_2.Left
                                triangle43_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Only a snapped piece that passed every colour and overlap check reaches the form. A drop
        ' without a snap skips this and moves on to the left-side attempt.
        If trg1 = 1 Then
            ' A new calculseul is created on each successful drop. Show is non-modal, so the
            ' handler keeps running and fills the form's fields after the form has appeared.
            Dim calculseul As calculseul = New calculseul()
            calculseul.Show()

            ' operation picks the sign used in every row: 1 is +, 2 is -, 3 is x and 4 is :. Any
            ' other value leaves the numbers and signs of the rows unset, while the "/" and total
            ' handling below still runs.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the value that wins the > comparison is placed first. Example:
                ' chiffre2d 3 and chiffre1g 4 give chiffre1 = 4 and chiffre2 = 3.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0,1), so
                ' 2*Rnd+1 lies in [1,3) and Int gives 1 or 2. That picks the operand order at
                ' random, which does not change a product.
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

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so chiffre1 holds
                ' the value that wins the > comparison.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row is filled only when the triangle to the right matched. It follows the
            ' same per-operation rules as the first row, using chiffre3g and chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then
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
            ' The third row is filled only when the triangle below matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4h
                    calculseul.chiffre6.Text = chiffre1b
                    calculseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                    Else
                        calculseul.chiffre5.Text = chiffre1b
                        calculseul.chiffre6.Text = chiffre4h
                    End If
                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then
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

            ' A row without a matching neighbour shows "/" in both operands and in its result box,
            ' and that result box is disabled so nothing can be typed there.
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
            ' The total box is disabled only when both extra rows are empty. With trd1 = 1 and
            ' trh1 = 0, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of every filled row get the label
            ' nombrechiffre & " x". For example, nombrechiffre 3 gives "3 x". Unfilled rows keep
            ' their labels unchanged.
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

        ' Second attempt, run only when no right-side snap happened. The piece lands 30 px to the
        ' left of a placed neighbour, whose g edge faces it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same plus or minus 10 px window, now around
                                ' ctrl.Left - 30. A neighbour at Left 100 and a piece at Left 64
                                ' give -6, a match, and the piece moves to Left 70.
                                If triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10 _
                                    And triangle43_5.Left - (ctrl.Left - 30) <= 10 _
                                    And triangle43_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g edge accepts codes 1 and 4. Any other code in range
                                    ' sends the piece home and leaves.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g value goes into chiffre2g, which fills
                                        ' the first row opposite chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle43_5.Top = ctrl.Top
                                        triangle43_5.Left = ctrl.Left - 30
                                        triangle43_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch. The right and upper
                                        ' placements never change it.
                                        gauche = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' A triangle exactly 30 px left of the snapped piece, on the same Top, supplies its d
            ' edge for the second row, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_5.Left - 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                        ' A d edge accepts codes 2 and 4. Any other code undoes
                                        ' the snap, re-enables the piece and leaves.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' A triangle exactly 53 px below the piece with the same Left supplies an h edge for
            ' the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_5.Top + 53 = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The overlap check is repeated for the new position. It undoes the left-side snap if
            ' the piece sits exactly on another disabled odd-suffixed triangle.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And
                            ctrl4.Name <> "triangle43_5" Then
                                    triangle43_5.Enabled = True
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' The form is built as in the first attempt, but the first row pairs the neighbour's
            ' chiffre2g with this piece's chiffre1d.
            If trg2 = 1 Then
                Dim calculseul As calculseul = New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' The second row pairs chiffre3d from the triangle on the left with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the h value in chiffre4h against chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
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

                    ElseIf operation = 4 Then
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
                ' Rows that found no neighbour are greyed out with "/", as in the first attempt.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"

                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"

                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                ' Total is disabled only when neither extra row matched.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The "nombrechiffre x" labels are applied to the first row and to any extra row
                ' that matched.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, run only when neither side snap happened. The piece lands 53 px above a
        ' placed neighbour, whose h edge faces the piece's bottom.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is the offset from the target Top of
                                ' ctrl.Top - 53. A neighbour at Top 200 and a piece at Top 150
                                ' give 3, a match, and the piece moves to Top 147 with the
                                ' neighbour's Left.
                                If triangle43_5.Top - ctrl.Top + 53 <= 10 And triangle43_5.Top - ctrl.Top + 53 >= -10 _
                                    And triangle43_5.Left - ctrl.Left <= 10 _
                                    And triangle43_5.Left - ctrl.Left >= -10 Then
                                    ' As with the other h-edge checks, codes 1 to 4 are accepted.
                                    ' Any other value returns the piece and leaves.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The neighbour's h value is stored in chiffre2h for the
                                        ' first row, opposite chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle43_5.Top = ctrl.Top - 53
                                        triangle43_5.Left = ctrl.Left
                                        triangle43_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' A triangle exactly 30 px to the left of the raised piece supplies a d edge for the
            ' second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_5.Left - 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' A triangle exactly 30 px to the right is checked on its g edge. A rejected code
            ' undoes the snap in the same way.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_5.Left + 30 = ctrl3.Left And triangle43_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Final overlap check for the raised position, with the same exclusion of the piece's
            ' own name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And
                        ctrl4.Name <> "triangle43_5" Then
                                    triangle43_5.Enabled = True
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' The first row pairs the h value chiffre2h from the neighbour below with chiffre1b.
            If trg3 = 1 Then
                Dim calculseul As calculseul = New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2h
                    calculseul.chiffre2.Text = chiffre1b
                    calculseul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul.chiffre1.Text = chiffre2h
                        calculseul.chiffre2.Text = chiffre1b
                    Else
                        calculseul.chiffre1.Text = chiffre1b
                        calculseul.chiffre2.Text = chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' The second row pairs chiffre3d with chiffre1g when the second-row flag is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4h
                        calculseul.chiffre6.Text = chiffre1b
                        calculseul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul.chiffre5.Text = chiffre4h
                            calculseul.chiffre6.Text = chiffre1b
                        Else
                            calculseul.chiffre5.Text = chiffre1b
                            calculseul.chiffre6.Text = chiffre4h
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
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

                    ElseIf operation = 4 Then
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
                ' Rows without a match show "/" and their result boxes are disabled.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"

                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"

                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                ' Total is disabled when both extra rows are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The labels follow the same rule: the first row always, extra rows only when
                ' their flag is 1.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises once per drop that snapped and passed every colour and overlap check.
        ' Drops that left early through Exit Sub never reach this line, and compteur shows the new
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' No placement matched, so the piece returns to triangle43_2's position. Enabled is left
        ' alone because nothing in this drop disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_5.Top = triangle43_2.Top
            triangle43_5.Left = triangle43_2.Left
        End If
    End Sub
End Class
