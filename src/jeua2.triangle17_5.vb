' Handles the release of the draggable triangle piece triangle17_5 on Panel1. It tries to snap the
' piece next to a piece that is already placed and whose facing edge has an accepted colour;
' otherwise it sends the piece back to triangle17_2's position. Three snap attempts run in order
' (piece right of a target, left of a target, then above it), and each later attempt runs only if
' the earlier ones set none of the shared flags trg1, trg2 or trg3. After a snap, the code looks
' for further neighbours beside and below the piece, and an overlap test can still reject the
' spot. A successful snap then opens a calculseul form with one number pair per matched edge and
' an operator chosen by the shared operation value. Every colour or number lookup first writes the
' shared couleur1 or chiffre key, then calls couleur_triangle or chiffrage, then reads couleur or
' chiffred/chiffreg/chiffreh.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The event arguments come from the TransPicture ActiveX control; the checks below treat
    ''' e.button 1 as the left button and 2 as the right button.
    ''' </summary>
    Private Sub triangle17_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_5.MouseUpEvent
        ' A right click shows triangle17_6 in front and hides this piece. The placement logic below
        ' does not run for triangle17_5 on the same release.
        If e.button = 2 Then
            triangle17_5.Visible = False
            triangle17_6.Visible = True
            triangle17_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the shared drag flag. A release with any other button except
        ' the right one still runs all the placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags restart at 0 on each release. trg1, trg2 and trg3 record which snap
        ' attempt succeeded, trd* marks a matching neighbour to the side and trh* one below. The
        ' form-building blocks read these flags to decide which rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own left, right and bottom edges. Each one is
        ' paired with the facing edge number of a neighbour when the calculation form is filled.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 4

        ' Snap attempt 1 puts the piece to the right of a target. It builds every name
        ' triangle{a}_{b}, with a from 1 to 61 and b in 2, 4, 6, and scans all of Panel1.Controls
        ' for each name. That is 183 names times the control count per release, and the loop does
        ' not stop at the first match.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already placed (Enabled = False) whose Top lies more than
                        ' one triangle1_1 height above socle1.Top can be snap targets. For
                        ' example, with socle1.Top at 500 and a height of 60, a target needs a Top
                        ' below 440.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_4 gives the key coul12_4d, where d selects the target's
                            ' right edge. The key reaches couleur_triangle through this shared
                            ' field, and couleur is tested right after the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' This is a ±10 pixel box around the spot 30 pixels right of the
                            ' target, at the same Top. Example: a target at Left 100, Top 200 and
                            ' a piece released at Left 137, Top 195 give 137 − 130 = 7 and 195 −
                            ' 200 = −5. Both are in range, so the piece snaps.
                            If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left + 30) <= 10 And triangle17_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A target right edge of colour 3 or 4 is accepted. Any other
                                ' colour inside the box sends the piece home and leaves the
                                ' handler before any flag is set or any form is opened.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage works from the shared chiffre key, and its result
                                    ' is read from chiffred. Copying it into chiffre2d keeps it
                                    ' from being overwritten by later lookups that reuse chiffred.
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact target coordinates because
                                    ' the neighbour and overlap tests below compare positions for
                                    ' strict equality, with no tolerance.
                                    triangle17_5.Top = ctrl.Top
                                    triangle17_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same marker the
                                    ' scans use for other pieces. The later rejection paths set
                                    ' Enabled back to True so a returned piece can be dragged
                                    ' again.
                                    triangle17_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle17_2's current Top and Left serve as this piece's
                                    ' home spot in every rejection path of this handler.
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' With the piece snapped, this looks for a placed piece exactly 30 pixels to its right at
        ' the same Top and checks that piece's left edge (the g key).
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the snap scan, the neighbour scans skip the socle1 height
                            ' test, so any placed piece at the exact offset counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                If triangle17_5.Left + 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                    ' A neighbour left edge of colour 1 or 4 is accepted. A
                                    ' mismatch undoes the snap, re-enables the piece and exits
                                    ' without opening a form, even though the target itself
                                    ' matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g later faces this piece's right-edge number
                                        ' chiffre1d in the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, this looks for a placed piece exactly 53 pixels lower at the same Left and checks
        ' its top edge (the h key). Colour 2 or 4 is accepted; anything else sends the piece home
        ' and exits.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is later paired with chiffre1b, this piece's
                                        ' bottom number, in the form's third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap test runs after attempt 1 whether or not it snapped, and it scans names
        ' ending in 1, 3 or 5. If any other placed piece has exactly this piece's Top and Left,
        ' the spot is taken, so the piece goes home re-enabled and no form opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle17_5 itself. The piece is disabled
                            ' after a snap and would otherwise always match its own position.
                            If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                triangle17_5.Enabled = True
                                triangle17_5.Top = triangle17_2.Top
                                triangle17_5.Left = triangle17_2.Left
                                triangle17_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If


                Next
            Next
        Next


        ' The form is built only when attempt 1 succeeded. Row 1 pairs the target's right number
        ' chiffre2d with this piece's left number chiffre1g.
        If trg1 = 1 Then
            Dim calculseulFrm As New calculseul
            calculseulFrm.Show()

            ' operation picks the operator: 1 shows the pair in fixed order with "+", 2 and 4 put
            ' the greater value first with "-" or ":", and 3 shows "x" with a random order. For
            ' any other value this block sets no sign and no numbers in row 1.
            If operation = 1 Then
                calculseulFrm.chiffre1.Text = chiffre2d
                calculseulFrm.chiffre2.Text = chiffre1g
                calculseulFrm.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Greater value first: with chiffre2d holding 2 and chiffre1g holding 5, the test
                ' fails and the form reads 5 - 2. Equal values take the Else branch, which looks
                ' the same either way.
                If chiffre2d > chiffre1g Then
                    calculseulFrm.chiffre1.Text = chiffre2d
                    calculseulFrm.chiffre2.Text = chiffre1g
                Else
                    calculseulFrm.chiffre1.Text = chiffre1g
                    calculseulFrm.chiffre2.Text = chiffre2d
                End If

                calculseulFrm.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer before each draw. Rnd returns a value in
                ' [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, each about half
                ' the time.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculseulFrm.chiffre1.Text = chiffre2d
                    calculseulFrm.chiffre2.Text = chiffre1g
                Else
                    calculseulFrm.chiffre1.Text = chiffre1g
                    calculseulFrm.chiffre2.Text = chiffre2d
                End If
                calculseulFrm.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    calculseulFrm.chiffre1.Text = chiffre2d
                    calculseulFrm.chiffre2.Text = chiffre1g
                Else
                    calculseulFrm.chiffre1.Text = chiffre1g
                    calculseulFrm.chiffre2.Text = chiffre2d
                End If

                calculseulFrm.signe1.Text = ":"
            End If


            ' Row 2 is filled only when a right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseulFrm.chiffre3.Text = chiffre3g
                    calculseulFrm.chiffre4.Text = chiffre1d
                    calculseulFrm.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseulFrm.chiffre3.Text = chiffre3g
                        calculseulFrm.chiffre4.Text = chiffre1d
                    Else
                        calculseulFrm.chiffre3.Text = chiffre1d
                        calculseulFrm.chiffre4.Text = chiffre3g
                    End If

                    calculseulFrm.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseulFrm.chiffre3.Text = chiffre3g
                        calculseulFrm.chiffre4.Text = chiffre1d
                    Else
                        calculseulFrm.chiffre3.Text = chiffre1d
                        calculseulFrm.chiffre4.Text = chiffre3g
                    End If
                    calculseulFrm.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseulFrm.chiffre3.Text = chiffre3g
                        calculseulFrm.chiffre4.Text = chiffre1d
                    Else
                        calculseulFrm.chiffre3.Text = chiffre1d
                        calculseulFrm.chiffre4.Text = chiffre3g
                    End If

                    calculseulFrm.signe2.Text = ":"
                End If
            End If


            ' Row 3 is filled only when a neighbour below matched. It pairs chiffre4h with
            ' chiffre1b under the same operator rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseulFrm.chiffre5.Text = chiffre4h
                    calculseulFrm.chiffre6.Text = chiffre1b
                    calculseulFrm.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseulFrm.chiffre5.Text = chiffre4h
                        calculseulFrm.chiffre6.Text = chiffre1b
                    Else
                        calculseulFrm.chiffre5.Text = chiffre1b
                        calculseulFrm.chiffre6.Text = chiffre4h
                    End If

                    calculseulFrm.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseulFrm.chiffre5.Text = chiffre4h
                        calculseulFrm.chiffre6.Text = chiffre1b
                    Else
                        calculseulFrm.chiffre5.Text = chiffre1b
                        calculseulFrm.chiffre6.Text = chiffre4h
                    End If
                    calculseulFrm.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseulFrm.chiffre5.Text = chiffre4h
                        calculseulFrm.chiffre6.Text = chiffre1b
                    Else
                        calculseulFrm.chiffre5.Text = chiffre1b
                        calculseulFrm.chiffre6.Text = chiffre4h
                    End If

                    calculseulFrm.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows "/" in every cell, and its answer box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculseulFrm.chiffre3.Text = "/"
                calculseulFrm.chiffre4.Text = "/"
                calculseulFrm.resultat2.Text = "/"
                calculseulFrm.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseulFrm.chiffre5.Text = "/"
                calculseulFrm.chiffre6.Text = "/"
                calculseulFrm.resultat3.Text = "/"
                calculseulFrm.resultat3.Enabled = False
            End If
            ' When only row 1 is present there is nothing to total, so the total box is blanked
            ' and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseulFrm.total.Text = "/"
                calculseulFrm.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the filled numbers get the label nombrechiffre followed
            ' by " x". The labels for rows 2 and 3 are set only when those rows were actually
            ' filled.
            If chiffremultiple = 1 Then
                calculseulFrm.m1.Text = nombrechiffre & " x"
                calculseulFrm.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseulFrm.m3.Text = nombrechiffre & " x"
                    calculseulFrm.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseulFrm.m5.Text = nombrechiffre & " x"
                    calculseulFrm.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Snap attempt 2 puts the piece to the left of a target and runs only when attempt 1 found
        ' nothing. It mirrors attempt 1, using the target's left edge (the g key, colours 1 or 4)
        ' and a snap spot 30 pixels left of the target.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()


                                ' The ±10 pixel box is centred on ctrl.Left − 30. Example: a
                                ' target at Left 300, Top 120 and a piece at Left 262, Top 126
                                ' give 262 − 270 = −8 and 126 − 120 = 6. The piece snaps to Left
                                ' 270, Top 120.
                                If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left - 30) <= 10 And triangle17_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_5.Top = ctrl.Top
                                        triangle17_5.Left = ctrl.Left - 30
                                        triangle17_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here, recording in shared state that
                                        ' the piece went on a target's left. This handler never
                                        ' reads it.
                                        gauche = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' This looks for a neighbour exactly 30 pixels further left at the same Top. Its right
            ' edge (the d key) must have colour 3 or 4, or the piece is sent home re-enabled.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is checked as in attempt 1. It reuses chiffre4h without
            ' clashing, because this branch runs only when attempt 1 did not snap.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()

                                    If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the position attempt 2 reached, so a taken spot is
            ' rejected before the form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If


                    Next
                Next
            Next
            ' Form for attempt 2: row 1 pairs the target's left number chiffre2g with this piece's
            ' right number chiffre1d. Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseulFrm As New calculseul
                calculseulFrm.Show()

                If operation = 1 Then
                    calculseulFrm.chiffre1.Text = chiffre2g
                    calculseulFrm.chiffre2.Text = chiffre1d
                    calculseulFrm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For operation 2, chiffre2g holding 7 against a chiffre1d of 2 shows 7 - 2.
                    ' Holding 1, it shows 2 - 1.
                    If chiffre2g > chiffre1d Then
                        calculseulFrm.chiffre1.Text = chiffre2g
                        calculseulFrm.chiffre2.Text = chiffre1d
                    Else
                        calculseulFrm.chiffre1.Text = chiffre1d
                        calculseulFrm.chiffre2.Text = chiffre2g
                    End If

                    calculseulFrm.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseulFrm.chiffre1.Text = chiffre2g
                        calculseulFrm.chiffre2.Text = chiffre1d
                    Else
                        calculseulFrm.chiffre1.Text = chiffre1d
                        calculseulFrm.chiffre2.Text = chiffre2g
                    End If
                    calculseulFrm.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseulFrm.chiffre1.Text = chiffre2g
                        calculseulFrm.chiffre2.Text = chiffre1d
                    Else
                        calculseulFrm.chiffre1.Text = chiffre1d
                        calculseulFrm.chiffre2.Text = chiffre2g
                    End If

                    calculseulFrm.signe1.Text = ":"
                End If


                ' Row 2 is filled only when a left neighbour matched, with the same operator rules
                ' as row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseulFrm.chiffre3.Text = chiffre3d
                        calculseulFrm.chiffre4.Text = chiffre1g
                        calculseulFrm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulFrm.chiffre3.Text = chiffre3d
                            calculseulFrm.chiffre4.Text = chiffre1g
                        Else
                            calculseulFrm.chiffre3.Text = chiffre1g
                            calculseulFrm.chiffre4.Text = chiffre3d
                        End If

                        calculseulFrm.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseulFrm.chiffre3.Text = chiffre3d
                            calculseulFrm.chiffre4.Text = chiffre1g
                        Else
                            calculseulFrm.chiffre3.Text = chiffre1g
                            calculseulFrm.chiffre4.Text = chiffre3d
                        End If
                        calculseulFrm.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseulFrm.chiffre3.Text = chiffre3d
                            calculseulFrm.chiffre4.Text = chiffre1g
                        Else
                            calculseulFrm.chiffre3.Text = chiffre1g
                            calculseulFrm.chiffre4.Text = chiffre3d
                        End If

                        calculseulFrm.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is filled only when the neighbour below matched in this attempt (trh2).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseulFrm.chiffre5.Text = chiffre4h
                        calculseulFrm.chiffre6.Text = chiffre1b
                        calculseulFrm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseulFrm.chiffre5.Text = chiffre4h
                            calculseulFrm.chiffre6.Text = chiffre1b
                        Else
                            calculseulFrm.chiffre5.Text = chiffre1b
                            calculseulFrm.chiffre6.Text = chiffre4h
                        End If

                        calculseulFrm.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseulFrm.chiffre5.Text = chiffre4h
                            calculseulFrm.chiffre6.Text = chiffre1b
                        Else
                            calculseulFrm.chiffre5.Text = chiffre1b
                            calculseulFrm.chiffre6.Text = chiffre4h
                        End If
                        calculseulFrm.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseulFrm.chiffre5.Text = chiffre4h
                            calculseulFrm.chiffre6.Text = chiffre1b
                        Else
                            calculseulFrm.chiffre5.Text = chiffre1b
                            calculseulFrm.chiffre6.Text = chiffre4h
                        End If

                        calculseulFrm.signe3.Text = ":"
                    End If
                End If
                ' Rows without a match are shown as "/" and their answer boxes are disabled, as in
                ' attempt 1.
                If trd2 = 0 Then
                    calculseulFrm.chiffre3.Text = "/"
                    calculseulFrm.chiffre4.Text = "/"
                    calculseulFrm.resultat2.Text = "/"
                    calculseulFrm.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseulFrm.chiffre5.Text = "/"
                    calculseulFrm.chiffre6.Text = "/"
                    calculseulFrm.resultat3.Text = "/"
                    calculseulFrm.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseulFrm.total.Text = "/"
                    calculseulFrm.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseulFrm.m1.Text = nombrechiffre & " x"
                    calculseulFrm.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseulFrm.m3.Text = nombrechiffre & " x"
                        calculseulFrm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseulFrm.m5.Text = nombrechiffre & " x"
                        calculseulFrm.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If




        ' Snap attempt 3 puts the piece above a target and runs only when both earlier attempts
        ' failed. It uses the target's top edge (the h key, colours 2 or 4) and a spot 53 pixels
        ' above the target at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' Rearranged, the test is ctrl.Top − 63 ≤ piece Top ≤ ctrl.Top −
                                ' 43, with Left within ±10. Example: a target at Top 400, Left 90
                                ' and a piece at Top 352, Left 95 give 352 − 400 + 53 = 5 and 95 −
                                ' 90 = 5, so the piece moves to Top 347, Left 90.
                                If triangle17_5.Top - ctrl.Top + 53 <= 10 And triangle17_5.Top - ctrl.Top + 53 >= -10 And triangle17_5.Left - ctrl.Left <= 10 And triangle17_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle17_5.Top = ctrl.Top - 53
                                        triangle17_5.Left = ctrl.Left
                                        triangle17_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' This looks for a neighbour 30 pixels to the left at the same Top, with a right edge
            ' (the d key) of colour 3 or 4. A match fills chiffre3d and trd3, which the form uses
            ' for row 2.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This looks for a neighbour 30 pixels to the right at the same Top, with a left edge
            ' (the g key) of colour 1 or 4. A colour mismatch sends the piece home re-enabled and
            ' exits, like the other neighbour checks.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()

                                    If triangle17_5.Left + 30 = ctrl3.Left And triangle17_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test runs for the attempt 3 position before the form opens, as it does
            ' for the other attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If


                    Next
                Next
            Next

            ' Form for attempt 3: row 1 pairs the target's top number chiffre2h with this piece's
            ' bottom number chiffre1b. Row 2 uses chiffre3d against chiffre1g when trd3 is 1.
            If trg3 = 1 Then
                Dim calculseulFrm As New calculseul
                calculseulFrm.Show()

                If operation = 1 Then
                    calculseulFrm.chiffre1.Text = chiffre2h
                    calculseulFrm.chiffre2.Text = chiffre1b
                    calculseulFrm.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseulFrm.chiffre1.Text = chiffre2h
                        calculseulFrm.chiffre2.Text = chiffre1b
                    Else
                        calculseulFrm.chiffre1.Text = chiffre1b
                        calculseulFrm.chiffre2.Text = chiffre2h
                    End If

                    calculseulFrm.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseulFrm.chiffre1.Text = chiffre2h
                        calculseulFrm.chiffre2.Text = chiffre1b
                    Else
                        calculseulFrm.chiffre1.Text = chiffre1b
                        calculseulFrm.chiffre2.Text = chiffre2h
                    End If
                    calculseulFrm.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseulFrm.chiffre1.Text = chiffre2h
                        calculseulFrm.chiffre2.Text = chiffre1b
                    Else
                        calculseulFrm.chiffre1.Text = chiffre1b
                        calculseulFrm.chiffre2.Text = chiffre2h
                    End If

                    calculseulFrm.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseulFrm.chiffre3.Text = chiffre3d
                        calculseulFrm.chiffre4.Text = chiffre1g
                        calculseulFrm.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseulFrm.chiffre3.Text = chiffre3d
                            calculseulFrm.chiffre4.Text = chiffre1g
                        Else
                            calculseulFrm.chiffre3.Text = chiffre1g
                            calculseulFrm.chiffre4.Text = chiffre3d
                        End If

                        calculseulFrm.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseulFrm.chiffre3.Text = chiffre3d
                            calculseulFrm.chiffre4.Text = chiffre1g
                        Else
                            calculseulFrm.chiffre3.Text = chiffre1g
                            calculseulFrm.chiffre4.Text = chiffre3d
                        End If
                        calculseulFrm.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseulFrm.chiffre3.Text = chiffre3d
                            calculseulFrm.chiffre4.Text = chiffre1g
                        Else
                            calculseulFrm.chiffre3.Text = chiffre1g
                            calculseulFrm.chiffre4.Text = chiffre3d
                        End If

                        calculseulFrm.signe2.Text = ":"
                    End If
                End If


                ' trh3 is reset at the start and set nowhere else in this handler, so the trh3 = 0
                ' block further down blanks row 3 for attempt 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseulFrm.chiffre5.Text = chiffre4h
                        calculseulFrm.chiffre6.Text = chiffre1b
                        calculseulFrm.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseulFrm.chiffre5.Text = chiffre4h
                            calculseulFrm.chiffre6.Text = chiffre1b
                        Else
                            calculseulFrm.chiffre5.Text = chiffre1b
                            calculseulFrm.chiffre6.Text = chiffre4h
                        End If

                        calculseulFrm.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseulFrm.chiffre5.Text = chiffre4h
                            calculseulFrm.chiffre6.Text = chiffre1b
                        Else
                            calculseulFrm.chiffre5.Text = chiffre1b
                            calculseulFrm.chiffre6.Text = chiffre4h
                        End If
                        calculseulFrm.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseulFrm.chiffre5.Text = chiffre4h
                            calculseulFrm.chiffre6.Text = chiffre1b
                        Else
                            calculseulFrm.chiffre5.Text = chiffre1b
                            calculseulFrm.chiffre6.Text = chiffre4h
                        End If

                        calculseulFrm.signe3.Text = ":"
                    End If
                End If
                ' Rows that stayed unmatched in attempt 3 show "/" and have their answer boxes
                ' disabled.
                If trd3 = 0 Then
                    calculseulFrm.chiffre3.Text = "/"
                    calculseulFrm.chiffre4.Text = "/"
                    calculseulFrm.resultat2.Text = "/"
                    calculseulFrm.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseulFrm.chiffre5.Text = "/"
                    calculseulFrm.chiffre6.Text = "/"
                    calculseulFrm.resultat3.Text = "/"
                    calculseulFrm.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseulFrm.total.Text = "/"
                    calculseulFrm.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseulFrm.m1.Text = nombrechiffre & " x"
                    calculseulFrm.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseulFrm.m3.Text = nombrechiffre & " x"
                        calculseulFrm.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseulFrm.m5.Text = nombrechiffre & " x"
                        calculseulFrm.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Any successful attempt counts as one placed piece. The shared compteurtriangle is
        ' incremented and its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' With no snap at all, the piece returns to triangle17_2's position. Enabled is left
        ' unchanged here because the piece is disabled only when it snaps.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_5.Top = triangle17_2.Top
            triangle17_5.Left = triangle17_2.Left
        End If

    End Sub

End Class
