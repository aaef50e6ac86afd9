' Handles the mouse release on the triangle7_1 piece inside Panel1. It tries to snap the piece
' against a piece already laid down, checks that the touching edges carry accepted colour codes,
' and on success opens a calculseul form with up to three number pairs to work out. Placed pieces
' are recognised by Enabled being False, so the piece disables itself when it snaps and is
' re-enabled when a later check rejects the spot. Three placements are tried in order (right of a
' piece, left of a piece, on top of a piece), each followed by searches for further touching edges
' and by a check that no odd-suffixed piece already holds the spot. The trg, trd and trh flags
' record which edges matched and decide which rows of the form are filled; a rejected or unmatched
' drop sends the piece back to triangle7_2's position.
Imports AxTransPicture
Imports System.Security.Cryptography
Imports Microsoft.Win32


Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle7_1. Button 2 only swaps the visible piece, button
    ''' 1 clears the drag flag, and any other button value skips both tests and still runs the full
    ''' placement logic below.
    ''' </summary>
    Private Sub triangle7_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_1.MouseUpEvent

        ' Button 2 swaps the piece for triangle7_2, and the rest of the handler does not run.
        If e.button = 2 Then

            ' Only visibility and z-order change here. triangle7_2 keeps its own position, and
            ' that position is also the home spot this handler sends triangle7_1 back to whenever
            ' a drop is rejected.
            triangle7_1.Visible = False
            triangle7_2.Visible = True
            triangle7_2.BringToFront()
            Exit Sub

        End If

        ' Only a left release clears the form-level _mouseDown flag; nothing in this branch ends
        ' the handler, so placement continues for button 1.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The nine flags hold the results of this release only. trg1, trg2 and trg3 say which
        ' placement snapped, and trd and trh say a second and third touching edge was found for
        ' it. They must be zeroed first because later blocks test them; for example, trg1 = 0 is
        ' what lets the second placement run at all.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: 3 on the g edge, 5 on the d edge and 2 on the b
        ' edge. Each row of the result form pairs one of them with the number read from the
        ' neighbour edge that touches it.
        chiffre1g = 3
        chiffre1d = 5
        chiffre1b = 2

        ' Names are rebuilt as triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6, so only
        ' even-suffixed pieces can be snap targets. Each name costs one full pass over
        ' Panel1.Controls.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A candidate must already be placed (disabled) and its Top must lie above
                        ' socle1.Top minus one piece height taken from triangle1_1. With
                        ' socle1.Top at 500 and a height of 60, only candidates with Top below 440
                        ' qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter triangle prefix and keeps
                            ' up to 12 characters, so triangle12_4 gives coul12_4d. couleur1 is
                            ' set before the call and couleur is tested after it, so the call must
                            ' stay between them.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()

                            ' Snap zone: the drop must be within 10 px, inclusive, of the spot 30
                            ' px right of the candidate on the same Top. With the candidate at
                            ' Left 100, Top 200, a drop at Left 137, Top 195 gives differences of
                            ' 7 and -5 and snaps to (130, 200). A drop at Left 141 gives 11 and is
                            ' ignored.
                            If triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= -10 And triangle7_1.Left - (ctrl.Left + 30) <= 10 And triangle7_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only codes 2 and 4 are accepted on the candidate's d edge.
                                ' Inside the snap zone, any other code returns the piece to
                                ' triangle7_2's spot and ends the handler, so neither the form nor
                                ' the counter is touched.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage reads chiffre the way couleur_triangle reads
                                    ' couleur1. Its chiffred result is copied into chiffre2d at
                                    ' once, before a later call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    triangle7_1.Top = ctrl.Top
                                    triangle7_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is how every
                                    ' search here recognises placed pieces. For the same reason,
                                    ' the odd-suffix overlap check below has to exclude
                                    ' triangle7_1 by name.
                                    triangle7_1.Enabled = False

                                    trg1 = 1

                                Else

                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Second edge for the first placement: look for a placed even piece on the other side of
        ' the snapped piece. This search uses exact coordinates rather than the 10 px zone.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                ' This reads the neighbour's g edge, whose number is paired with
                                ' chiffre1d in row 2 of the form.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()

                                ' With this piece snapped at Left 130, Top 200, only a placed
                                ' piece at exactly Left 160, Top 200 counts.
                                If triangle7_1.Left + 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then

                                    ' Codes 3 and 4 are accepted for a g edge. A mismatch undoes
                                    ' the snap, re-enables the piece so it no longer counts as
                                    ' placed, and exits, so no form opens even though trg1 is
                                    ' already 1.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        triangle7_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Third edge: a placed even piece whose Top is exactly 53 px below this one at the same
        ' Left. Its h edge (codes 1 or 4) supplies chiffre4h, which is paired with chiffre1b.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                Call couleur_triangle()

                                ' With this piece at Top 200, Left 130, only a placed piece at Top
                                ' 253, Left 130 matches; one at Top 254 is not a neighbour.
                                If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()

                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left
                                        triangle7_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Overlap check over odd suffixes 1, 3 and 5: if a placed odd piece sits at exactly this
        ' piece's Top and Left, the drop is undone. It runs even when nothing snapped, and it
        ' comes before the form so that a rejected spot never opens one.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then


                                ' The piece is re-enabled and moved back to triangle7_2's
                                ' position, so later searches do not treat it as placed.
                                triangle7_1.Enabled = True
                                triangle7_1.Top = triangle7_2.Top
                                triangle7_1.Left = triangle7_2.Left
                                triangle7_1.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next


        ' The form is built only after every check has passed. Any rejection above has already
        ' left the handler through Exit Sub.
        If trg1 = 1 Then

            ' A new calculseul form opens for each successful placement. Its rows 1, 2 and 3
            ' (chiffre1/2, chiffre3/4 and chiffre5/6, with signe1 to signe3) carry the pairs from
            ' the first, second and third matched edges.
            Dim f1 As New calculseul

            f1.Show()
            ' Timer2 is started and valide.Text is set to 1 on every successful placement, in all
            ' three branches.
            Timer2.Enabled = True
            valide.Text = "1"


            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves row 1's numbers and sign unassigned by this code.
            If operation = 1 Then

                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For - and : the larger value goes first, and ties take the else branch.
                ' chiffre2d 7 against 3 shows 7 - 3, while chiffre2d 2 shows 3 - 2.
                If chiffre2d > chiffre1g Then

                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g

                Else

                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If

                f1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) yields only 1 or
                ' 2 because Rnd lies in [0, 1). For example, Rnd 0.7 gives Int(2.4) = 2, which
                ' puts chiffre1g first. For x, the order is a coin flip.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g

                Else

                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If

                f1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division follows the subtraction rule, so the larger number is always shown as
                ' the dividend.
                If chiffre2d > chiffre1g Then

                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g

                Else

                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d

                End If

                f1.signe1.Text = ":"

            End If


            ' Row 2 is filled only when the second edge matched. Its ordering rules for -, x and :
            ' mirror row 1, with chiffre3g against chiffre1d.
            If trd1 = 1 Then


                If operation = 1 Then

                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' chiffre3g 4 against chiffre1d 5 takes the else branch and shows 5 - 4.
                    If chiffre3g > chiffre1d Then

                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d

                    Else

                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g

                    End If

                    f1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d

                    Else

                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g

                    End If

                    f1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d

                    Else

                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g

                    End If


                    f1.signe2.Text = ":"

                End If

            End If


            ' Row 3 pairs chiffre4h, from the piece below, with chiffre1b under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then

                    f1.chiffre5.Text = chiffre4h
                    f1.chiffre6.Text = chiffre1b
                    f1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b

                    Else

                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h

                    End If


                    f1.signe3.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b

                    Else

                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h

                    End If

                    f1.signe3.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b

                    Else

                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h

                    End If


                    f1.signe3.Text = ":"

                End If

            End If


            ' A row with no matched edge shows / in place of its numbers, and its result box is
            ' disabled, so only rows holding a real pair can be answered.
            If trd1 = 0 Then

                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False

            End If


            If trh1 = 0 Then

                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False

            End If

            ' total is disabled only when row 1 is the sole filled row.
            If trd1 = 0 And trh1 = 0 Then

                f1.total.Text = "/"
                f1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by x beside
            ' both of its numbers. The m labels of unfilled rows are left as they are.
            If chiffremultiple = 1 Then

                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' Second placement, tried only when the first did not snap: the spot 30 px left of a
        ' placed even piece. It reads that piece's g edge (codes 3 or 4) and pairs it with
        ' chiffre1d.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()

                                ' This is the same 10 px zone, mirrored. With the candidate at
                                ' Left 100, the target Left is 70, so drops from Left 60 to 80 on
                                ' a Top within 10 px will snap.
                                If triangle7_1.Top - ctrl.Top <= 10 And triangle7_1.Top - ctrl.Top >= -10 And triangle7_1.Left - (ctrl.Left - 30) <= 10 And triangle7_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()

                                        chiffre2g = chiffreg

                                        triangle7_1.Top = ctrl.Top
                                        triangle7_1.Left = ctrl.Left - 30
                                        triangle7_1.Enabled = False

                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' The other side now lies 30 px to the left of the snapped piece. Its d edge (codes 2
            ' or 4) supplies chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' With this piece snapped at Left 70, Top 200, only a placed
                                    ' piece at exactly Left 40, Top 200 counts.
                                    If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' This below-edge search is identical to the one in the first placement; here it sets
            ' trh2 and chiffre4h.
            If trg2 = 1 Then


                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    Call couleur_triangle()

                                    If triangle7_1.Top + 53 = ctrl3.Top And triangle7_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' The same odd-suffix overlap check, so a snap onto a spot held by an odd piece is
            ' undone before any form opens.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then


                                    triangle7_1.Enabled = True
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    triangle7_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Rows for this placement: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4h with chiffre1b. The operation rules are
            ' the same as in the first placement.
            If trg2 = 1 Then

                Dim f1 As New calculseul

                f1.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then


                    ' gauche
                    f1.chiffre1.Text = chiffre2g
                    f1.chiffre2.Text = chiffre1d
                    f1.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' gauche
                    If chiffre2g > chiffre1d Then

                        f1.chiffre1.Text = chiffre2g
                        f1.chiffre2.Text = chiffre1d
                    Else

                        f1.chiffre1.Text = chiffre1d
                        f1.chiffre2.Text = chiffre2g

                    End If

                    ' gauche
                    f1.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        ' gauche
                        f1.chiffre1.Text = chiffre2g
                        f1.chiffre2.Text = chiffre1d

                    Else

                        f1.chiffre1.Text = chiffre1d
                        f1.chiffre2.Text = chiffre2g

                    End If

                    ' gauche
                    f1.signe1.Text = "x"


                ElseIf operation = 4 Then

                    ' gauche
                    If chiffre2g > chiffre1d Then

                        f1.chiffre1.Text = chiffre2g
                        f1.chiffre2.Text = chiffre1d

                    Else

                        f1.chiffre1.Text = chiffre1d
                        f1.chiffre2.Text = chiffre2g

                    End If

                    ' gauche
                    f1.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the left-hand neighbour's d edge matched.
                If trd2 = 1 Then

                    If operation = 1 Then

                        'droite
                        f1.chiffre3.Text = chiffre3d
                        f1.chiffre4.Text = chiffre1g
                        f1.signe2.Text = "+"


                    ElseIf operation = 2 Then

                        'droite


                        If chiffre3d > chiffre1g Then

                            f1.chiffre3.Text = chiffre3d
                            f1.chiffre4.Text = chiffre1g

                        Else

                            f1.chiffre3.Text = chiffre1g
                            f1.chiffre4.Text = chiffre3d

                        End If

                        f1.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            'droite
                            f1.chiffre3.Text = chiffre3d
                            f1.chiffre4.Text = chiffre1g

                        Else

                            f1.chiffre3.Text = chiffre1g
                            f1.chiffre4.Text = chiffre3d

                        End If

                        f1.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        'droite


                        If chiffre3d > chiffre1g Then

                            f1.chiffre3.Text = chiffre3d
                            f1.chiffre4.Text = chiffre1g

                        Else

                            f1.chiffre3.Text = chiffre1g
                            f1.chiffre4.Text = chiffre3d

                        End If


                        f1.signe2.Text = ":"

                    End If


                End If


                ' Row 3 is filled only when a piece exactly 53 px below was found.
                If trh2 = 1 Then

                    If operation = 1 Then

                        ' haut
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                        f1.signe3.Text = "+"


                    ElseIf operation = 2 Then

                        ' haut


                        If chiffre4h > chiffre1b Then

                            f1.chiffre5.Text = chiffre4h
                            f1.chiffre6.Text = chiffre1b

                        Else

                            f1.chiffre5.Text = chiffre1b
                            f1.chiffre6.Text = chiffre4h

                        End If


                        f1.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            ' haut
                            f1.chiffre5.Text = chiffre4h
                            f1.chiffre6.Text = chiffre1b

                        Else

                            f1.chiffre5.Text = chiffre1b
                            f1.chiffre6.Text = chiffre4h

                        End If

                        f1.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        ' haut


                        If chiffre4h > chiffre1b Then

                            f1.chiffre5.Text = chiffre4h
                            f1.chiffre6.Text = chiffre1b

                        Else

                            f1.chiffre5.Text = chiffre1b
                            f1.chiffre6.Text = chiffre4h

                        End If

                        f1.signe3.Text = ":"

                    End If

                End If


                ' pas de 1 er triangle disponible

                If trd2 = 0 Then

                    f1.chiffre3.Text = "/"
                    f1.chiffre4.Text = "/"
                    f1.resultat2.Text = "/"
                    f1.resultat2.Enabled = False

                End If


                ' pas de 2   triangle disponible

                If trh2 = 0 Then

                    f1.chiffre5.Text = "/"
                    f1.chiffre6.Text = "/"
                    f1.resultat3.Text = "/"
                    f1.resultat3.Enabled = False

                End If

                ' pas de triangle droit et pas de triangle haut sur chaque cote

                If trd2 = 0 And trh2 = 0 Then

                    f1.total.Text = "/"
                    f1.total.Enabled = False

                End If

                ' The repeat markers follow the same rule as in the first placement, covering only
                ' rows this placement filled.
                If chiffremultiple = 1 Then

                    f1.m1.Text = nombrechiffre & " x"
                    f1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        f1.m3.Text = nombrechiffre & " x"
                        f1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        f1.m5.Text = nombrechiffre & " x"
                        f1.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If

        End If

        ' Third placement, only when neither side placement snapped: the piece is dropped on top
        ' of a placed even piece, and that piece's h edge (codes 1 or 4) is read.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                Call couleur_triangle()

                                ' The test is on Top - ctrl.Top + 53, so the target Top is 53 px
                                ' above the candidate. With ctrl.Top at 300 the target is 247, and
                                ' a drop at Top 250 gives 3 and snaps to 247 at the candidate's
                                ' Left.
                                If triangle7_1.Top - ctrl.Top + 53 <= 10 And triangle7_1.Top - ctrl.Top + 53 >= -10 And triangle7_1.Left - ctrl.Left <= 10 And triangle7_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()

                                        chiffre2h = chiffreh

                                        ' The piece snaps exactly 53 px above the candidate, the
                                        ' same offset the below-edge searches look for.
                                        triangle7_1.Top = ctrl.Top - 53
                                        triangle7_1.Left = ctrl.Left
                                        triangle7_1.Enabled = False

                                        trg3 = 1

                                    Else

                                        triangle7_1.Top = triangle7_2.Top
                                        triangle7_1.Left = triangle7_2.Left

                                        Exit Sub

                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' A side search to the left, as in the second placement, giving chiffre3d for row 2.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    If triangle7_1.Left - 30 = ctrl2.Left And triangle7_1.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True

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


                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    If triangle7_1.Left + 30 = ctrl3.Left And triangle7_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle7_1.Top = triangle7_2.Top
                                            triangle7_1.Left = triangle7_2.Left
                                            triangle7_1.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If


            ' The same odd-suffix overlap check, run before the form is built.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle7_1.Top = ctrl4.Top And triangle7_1.Left = ctrl4.Left And ctrl4.Name <> "triangle7_1" Then


                                    triangle7_1.Enabled = True
                                    triangle7_1.Top = triangle7_2.Top
                                    triangle7_1.Left = triangle7_2.Left
                                    triangle7_1.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row 1 pairs the lower piece's h number, chiffre2h, with this piece's chiffre1b.
            If trg3 = 1 Then

                Dim f1 As New calculseul

                f1.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then


                    f1.chiffre1.Text = chiffre2h
                    f1.chiffre2.Text = chiffre1b
                    f1.signe1.Text = "+"


                ElseIf operation = 2 Then


                    ' With chiffre2h 6 against chiffre1b 2 the row reads 6 - 2; with chiffre2h 1
                    ' it reads 2 - 1.
                    If chiffre2h > chiffre1b Then

                        f1.chiffre1.Text = chiffre2h
                        f1.chiffre2.Text = chiffre1b
                    Else

                        f1.chiffre1.Text = chiffre1b
                        f1.chiffre2.Text = chiffre2h

                    End If


                    f1.signe1.Text = "-"


                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        f1.chiffre1.Text = chiffre2h
                        f1.chiffre2.Text = chiffre1b

                    Else

                        f1.chiffre1.Text = chiffre1b
                        f1.chiffre2.Text = chiffre2h

                    End If

                    f1.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        f1.chiffre1.Text = chiffre2h
                        f1.chiffre2.Text = chiffre1b
                    Else

                        f1.chiffre1.Text = chiffre1b
                        f1.chiffre2.Text = chiffre2h

                    End If

                    f1.signe1.Text = ":"

                End If

                ' Row 2 pairs chiffre3d with chiffre1g, ordered as in the other placements.
                If trd3 = 1 Then

                    If operation = 1 Then

                        f1.chiffre3.Text = chiffre3d
                        f1.chiffre4.Text = chiffre1g
                        f1.signe2.Text = "+"


                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then

                            f1.chiffre3.Text = chiffre3d
                            f1.chiffre4.Text = chiffre1g

                        Else

                            f1.chiffre3.Text = chiffre1g
                            f1.chiffre4.Text = chiffre3d

                        End If

                        f1.signe2.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            f1.chiffre3.Text = chiffre3d
                            f1.chiffre4.Text = chiffre1g

                        Else

                            f1.chiffre3.Text = chiffre1g
                            f1.chiffre4.Text = chiffre3d

                        End If


                        f1.signe2.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then

                            f1.chiffre3.Text = chiffre3d
                            f1.chiffre4.Text = chiffre1g

                        Else

                            f1.chiffre3.Text = chiffre1g
                            f1.chiffre4.Text = chiffre3d

                        End If

                        f1.signe2.Text = ":"

                    End If

                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        'haut
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                        f1.signe3.Text = "+"


                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then

                            f1.chiffre5.Text = chiffre4h
                            f1.chiffre6.Text = chiffre1b

                        Else

                            f1.chiffre5.Text = chiffre1b
                            f1.chiffre6.Text = chiffre4h

                        End If

                        f1.signe3.Text = "-"


                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            f1.chiffre5.Text = chiffre4h
                            f1.chiffre6.Text = chiffre1b

                        Else

                            f1.chiffre5.Text = chiffre1b
                            f1.chiffre6.Text = chiffre4h

                        End If


                        f1.signe3.Text = "x"


                    ElseIf operation = 4 Then


                        If chiffre4h > chiffre1b Then

                            f1.chiffre5.Text = chiffre4h
                            f1.chiffre6.Text = chiffre1b

                        Else

                            f1.chiffre5.Text = chiffre1b
                            f1.chiffre6.Text = chiffre4h

                        End If


                        f1.signe3.Text = ":"

                    End If

                End If


                ' pas de triangle disponible

                If trd3 = 0 Then

                    f1.chiffre3.Text = "/"
                    f1.chiffre4.Text = "/"
                    f1.resultat2.Text = "/"
                    f1.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    f1.chiffre5.Text = "/"
                    f1.chiffre6.Text = "/"
                    f1.resultat3.Text = "/"
                    f1.resultat3.Enabled = False


                End If

                ' pas de triangle droit et pas de triangle haut

                If trd3 = 0 And trh3 = 0 Then

                    f1.total.Text = "/"
                    f1.total.Enabled = False

                End If

                ' 1 chiffre repet
                If chiffremultiple = 1 Then

                    f1.m1.Text = nombrechiffre & " x"
                    f1.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        f1.m3.Text = nombrechiffre & " x"
                        f1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        f1.m5.Text = nombrechiffre & " x"
                        f1.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If

        End If


        ' The counter rises once for every release that snapped, whether or not further edges
        ' matched. Releases that ended in a rejection have already exited and never reach this
        ' point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' A release that snapped nowhere returns the piece to triangle7_2's position, ready to be
        ' dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle7_1.Top = triangle7_2.Top
            triangle7_1.Left = triangle7_2.Left

        End If

    End Sub

End Class
