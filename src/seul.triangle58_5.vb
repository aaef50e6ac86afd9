' Handles the release of the draggable triangle piece triangle58_5 on Panel1. A right-click swaps
' it for triangle58_6. A left release tries to snap it beside a piece that is already fixed, and
' then sets up an arithmetic exercise. Three placements are tried in order: to the right of an
' anchor, to its left, or above it. Each later placement runs only if the earlier ones found
' nothing. Neighbouring edge values come from the shared couleur1/couleur_triangle and
' chiffre/chiffrage helpers, and the trg, trd and trh flags carry the matches through to the
' calculseul form, the counter update or the return to triangle58_2's position.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. The TransPicture event reports the left button
    ''' as 1 and the right button as 2, so other buttons fall through to the placement logic below.
    ''' </summary>
    Private Sub triangle58_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_5.MouseUpEvent
        ' A right-click does no placement at all. It hides this piece and brings triangle58_6 to
        ' the front, then leaves before any flag, position or counter is touched.
        If e.button = 2 Then
            triangle58_5.Visible = False
            triangle58_6.Visible = True
            triangle58_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button other than 1 or 2 still reaches the
        ' placement attempt with _mouseDown unchanged.
        If e.button = 1 Then _mouseDown = False
        ' Clear every edge flag left by the previous drop. trgN means placement N snapped, and
        ' trdN or trhN mean that placement also found a side or lower neighbour. The later blocks
        ' test these flags with = 0, so stale 1s would skip a placement or fill the wrong rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this piece. Each one is paired with the neighbour edge it touches:
        ' chiffre1g with a d edge, chiffre1d with a g edge, and chiffre1b with an h edge, when the
        ' form rows are filled.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1b = 1
        ' Declared once, but a calculseul is only created inside the branch of the placement that
        ' succeeded. Since at most one trg flag can become 1, at most one form opens per drop.
        Dim calcul As calculseul
        ' Placement 1 puts this piece to the right of a fixed piece. Each even-suffixed name from
        ' triangle1_2 to triangle61_6 is built and looked up by scanning all of Panel1's controls,
        ' which is 61 x 3 full scans per search block.
        For a = 1 To 61

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls


                    ' Pieces are located only by name. A generated name with no matching control
                    ' simply matches nothing and costs one scan.
                    If ctrl.Name = triangle Then
                        ' A piece counts as fixed when it is disabled. For this first snap, an
                        ' anchor must also have its Top above socle1 by more than one piece
                        ' height, taken from triangle1_1.Height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index part, so triangle12_4 gives the key coul12_4d. couleur is
                            ' tested right after couleur_triangle runs, so the key must be set
                            ' before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels either way around the spot 30 pixels
                            ' right of the anchor. For an anchor at Left 100, Top 200 and a drop
                            ' at Left 137, Top 205: 137 - 130 = 7 and 205 - 200 = 5, both in
                            ' range, so the piece snaps to Left 130, Top 200.
                            If triangle58_5.Top - ctrl.Top <= 10 And triangle58_5.Top - ctrl.Top >= -10 And triangle58_5.Left - (ctrl.Left + 30) <= 10 And triangle58_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' The anchor's d edge is accepted only for couleur 3 or 4. A fixed
                                ' piece within range but with another value sends this piece back
                                ' to triangle58_2's position and ends the handler, with no form
                                ' and no counter change.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffred is read immediately after chiffrage runs on the key
                                    ' in chiffre. The key assignment therefore has to come first,
                                    ' and chiffre2d keeps the value for row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Align exactly on the anchor. The neighbour searches below
                                    ' compare coordinates with =, with no tolerance, so they
                                    ' depend on this exact snap.
                                    triangle58_5.Top = ctrl.Top
                                    triangle58_5.Left = ctrl.Left + 30

                                    ' Disabling marks this piece as placed, the same state every
                                    ' search here uses to recognise fixed pieces.
                                    triangle58_5.Enabled = False
                                    ' trg1 = 1 selects the form branch below and also keeps
                                    ' placements 2 and 3 from running.
                                    trg1 = 1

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

        ' From the snapped spot, look for a fixed piece exactly 30 pixels to the right on the same
        ' Top; its g edge feeds row two. The anchor height filter is not applied to this search.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: after snapping to Left 130, Top 200, a disabled piece
                                ' at Left 160, Top 200 is the right-hand neighbour.
                                If triangle58_5.Left + 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then

                                    ' A g edge is accepted for couleur 2 or 4. A mismatch undoes
                                    ' the snap: the piece returns to triangle58_2's position and
                                    ' is re-enabled so it can be dragged again.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with this piece's chiffre1d in row
                                        ' two.
                                        chiffre3g = chiffreg
                                        trd1 = 1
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

        ' Look for a fixed piece exactly 53 pixels below at the same Left, for example Top 253
        ' when snapped at Top 200. Its h edge feeds row three, and any couleur from 1 to 4 is
        ' accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle58_5.Top + 53 = ctrl3.Top And triangle58_5.Left = ctrl3.Left Then

                                    ' Any other couleur undoes the snap in the same way as the
                                    ' side search and ends the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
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
        ' Overlap check. A disabled piece with an odd suffix (1, 3 or 5) at exactly this position
        ' rejects the drop. The check runs whether or not the snap succeeded, so without a snap it
        ' compares the raw drop position. It runs before the form is created, so a rejected drop
        ' opens nothing and leaves the counter unchanged.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This piece itself has suffix 5 and is disabled after a snap, so its
                            ' own name is excluded. Otherwise it would always overlap itself.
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

        ' Placement 1 succeeded, so the exercise form is opened. Timer2 is started and valide is
        ' set to 1 before any operand field is filled.
        If trg1 = 1 Then

            calcul = New calculseul
            ' Show is modeless, so the handler keeps running and fills the fields of the form that
            ' is already visible.
            calcul.Show()

            Timer2.Enabled = True
            valide.Text = 1

            ' operation selects the exercise type: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division. Row one pairs the anchor's d value chiffre2d with this piece's chiffre1g
            ' of 8.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater is written first. Example:
                ' chiffre2d = 3 gives 8 - 3 instead of 3 - 8. On a tie, the else branch puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' The multiplication order is random. Rnd is in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' or 2, and 1 keeps the anchor's value first. Randomize reseeds from the system
                ' timer on each call.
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
                ' Division uses the same greater-first ordering as subtraction, with ":" as its
                ' sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only if the right-hand neighbour matched. It pairs chiffre3g with
            ' this piece's chiffre1d, using the same ordering rules per operation as row one.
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
                    ' Each row draws its own random order, so row two can come out reversed while
                    ' row one does not.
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
            ' Row three pairs the lower neighbour's chiffre4h with this piece's chiffre1b, using
            ' the same ordering rules.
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
            ' A row with no neighbour is shown as "/" and its result field is disabled, so only
            ' rows with a real neighbour can be answered.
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
            ' With neither extra row present, total is blanked and disabled as well. With one or
            ' two extra rows it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each present row get nombrechiffre
            ' followed by " x". Rows marked "/" keep their labels as they were.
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

        ' Placement 2 runs only when placement 1 found no anchor. It puts this piece 30 pixels to
        ' the left of a fixed piece and reads that piece's g edge, with the same 10-pixel
        ' tolerance and the same anchor height filter.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 gives a target Left of
                                ' 70, so a drop at Left 62, Top 196 (offsets -8 and -4) snaps to
                                ' Left 70, Top 200.
                                If triangle58_5.Top - ctrl.Top <= 10 And triangle58_5.Top - ctrl.Top >= -10 And triangle58_5.Left - (ctrl.Left - 30) <= 10 And triangle58_5.Left - (ctrl.Left - 30) >= -10 Then


                                    ' The g edge is accepted for couleur 2 or 4. On success,
                                    ' gauche is also set to 1, alongside trg2.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_5.Top = ctrl.Top
                                        triangle58_5.Left = ctrl.Left - 30

                                        triangle58_5.Enabled = False
                                        ' trg2 = 1 keeps placement 3 from running and selects this
                                        ' placement's form branch.
                                        trg2 = 1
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

            ' The side neighbour is now searched 30 pixels to the left. Its d edge must be couleur
            ' 3 or 4, and the value goes to chiffre3d to pair with chiffre1g in row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_5.Left - 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatched d edge undoes the snap and re-enables
                                            ' the piece before leaving.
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

            ' This is the same lower-neighbour search as in placement 1, exactly 53 pixels below,
            ' but it records trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle58_5.Top + 53 = ctrl3.Top And triangle58_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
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
            ' Same overlap check against odd-suffixed pieces, run before any form is created for
            ' this placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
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

            ' Form setup mirrors placement 1 with the sides swapped. Row one pairs the anchor's g
            ' value chiffre2g with this piece's chiffre1d, and row two pairs chiffre3d with
            ' chiffre1g.
            If trg2 = 1 Then

                calcul = New calculseul
                calcul.Show()

                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 5 compares greater than chiffre1d = 1, so the row reads
                    ' 5 - 1.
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
                ' Row two appears only when the left-hand neighbour's d edge matched (trd2).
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
                ' Row three appears only when the piece below matched (trh2).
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
                ' Missing rows are blanked and disabled exactly as in placement 1.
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
        ' Placement 3 runs only when neither side placement matched. It puts this piece 53 pixels
        ' above a fixed piece and reads that piece's h edge, accepting any couleur from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 is the offset from the spot 53 pixels above
                                ' the anchor. Example: anchor at Top 300, Left 100; a drop at Top
                                ' 250, Left 104 gives 250 - 300 + 53 = 3 and an offset of 4, so
                                ' the piece snaps to Top 247, Left 100.
                                If triangle58_5.Top - ctrl.Top + 53 <= 10 And triangle58_5.Top - ctrl.Top + 53 >= -10 And triangle58_5.Left - ctrl.Left <= 10 And triangle58_5.Left - ctrl.Left >= -10 Then


                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snap to 53 pixels above the anchor, the same vertical
                                        ' spacing the lower-neighbour searches expect.
                                        triangle58_5.Top = ctrl.Top - 53
                                        triangle58_5.Left = ctrl.Left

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


            ' From the snapped spot, a fixed piece exactly 30 pixels to the left supplies its d
            ' edge (couleur 3 or 4) as chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_5.Left - 30 = ctrl2.Left And triangle58_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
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

            ' A fixed piece exactly 30 pixels to the right supplies its g edge (couleur 2 or 4) as
            ' chiffre3g. It sets trd3, the same flag used by the left-hand search.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_5.Left + 30 = ctrl3.Left And triangle58_5.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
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

            ' Same overlap check, run before this placement's form is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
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

            ' Row one pairs the lower piece's chiffre2h with this piece's chiffre1b. Row two, when
            ' trd3 is 1, shows chiffre3d with chiffre1g.
            If trg3 = 1 Then

                calcul = New calculseul
                calcul.Show()

                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same greater-first rule. Example: chiffre2h = 4 against chiffre1b = 1 reads
                    ' 4 - 1.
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
                ' Row two is filled from chiffre3d and chiffre1g whenever trd3 is 1.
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
                ' Row three uses chiffre4h with chiffre1b only when trh3 is 1.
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
                ' Missing rows and the total are blanked the same way as in the other placements.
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
        ' At most one trg flag can be 1, since each later placement needs the earlier flags at 0.
        ' A drop that got this far with a snap adds one to compteurtriangle and shows it in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was within tolerance in any of the three placements, so the piece returns to
        ' triangle58_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_5.Top = triangle58_2.Top
            triangle58_5.Left = triangle58_2.Left
        End If
    End Sub
End Class
