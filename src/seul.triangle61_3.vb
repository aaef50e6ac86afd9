' Handles the release of the draggable triangle piece triangle61_3 on Panel1. It tries to snap the
' piece against an already placed, disabled triangle, checks its other sides against exact
' neighbours and, on success, opens a calculseul form with one arithmetic exercise for each
' matched side. Three snap cases are tried in turn, each only if the earlier ones found no anchor:
' an anchor to the left, an anchor to the right, then an anchor below. Each side test builds a
' name such as "coul12_4d", calls couleur_triangle and reads couleur, then for accepted sides sets
' chiffre and calls chiffrage before reading chiffred, chiffreg or chiffreh, so those helper calls
' must stay in that order. A wrong colour or an exact overlap with another placed piece sends the
' piece back to triangle61_2's position and ends the handler; a successful snap increments
' compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Button values follow the mouse mask passed by the ActiveX control. Only 1 and 2 get special
    ''' handling, and any other value goes straight into the placement search with _mouseDown left
    ''' as it was.
    ''' </summary>
    Private Sub triangle61_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_3.MouseUpEvent

        ' Button 2 swaps in triangle61_4 and returns, so the placement search below does not run.
        If e.button = 2 Then
            ' Hides this piece and shows triangle61_4 in its place; BringToFront keeps the shown
            ' control above any overlapping triangles in Panel1.
            triangle61_3.Visible = False
            triangle61_4.Visible = True
            triangle61_4.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Clearing _mouseDown ends the drag for a button-1 release; the placement search below
            ' still runs for that release.
            _mouseDown = False
        End If
        ' All nine flags are zeroed on every drop so that nothing from an earlier drop leaks in.
        ' For snap cases 1, 2 and 3, trg* marks that an anchor was accepted, trd* that a side
        ' neighbour was accepted and trh* that a vertical neighbour was accepted; the form-filling
        ' blocks branch only on these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The three numbers carried by this piece. 5 is paired with the number facing its left
        ' side, 1 with its right side and 6 with its bottom side in the exercises below. For
        ' example, with addition, an anchor on the left whose right-side number is 3 gives the row
        ' 3 + 5.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 6

        ' Case 1 looks for an anchor to the left. It walks the candidate names triangle1_2 through
        ' triangle61_6 with even suffixes only, and for each name scans every control in Panel1,
        ' so a name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, because this handler disables the
                        ' piece the same way when it snaps. Only anchors whose Top lies above
                        ' socle1.Top minus one triangle height qualify. The neighbour scans
                        ' further down do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives "coul12_4d"; length 12 covers the longest suffix.
                            ' The trailing letter differs per side test: d here, g and h in the
                            ' other tests.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is ±10 px around the point 30 px to the right of the
                            ' anchor, at the anchor's height. Example: anchor at Top 195, Left 310
                            ' and this piece at Top 200, Left 345 give differences of 5 and 5, so
                            ' the piece snaps to Top 195, Left 340.
                            If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left + 30) <= 10 And triangle61_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 2 and 4 accept this contact; any other value
                                ' left in couleur by couleur_triangle rejects the drop.
                                If couleur = 2 Or couleur = 4 Then


                                    ' chiffre uses the same name as couleur1, so chiffrage works
                                    ' on the same side that passed the colour test. Its result is
                                    ' read from chiffred right after the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' Stored as the anchor's number for the first row; it is
                                    ' written before any further chiffrage call in this pass.
                                    chiffre2d = chiffred

                                    ' Placing the piece exactly on the snap point lets the
                                    ' neighbour tests below use exact equality. Disabling it marks
                                    ' it as placed for later drops and for its own overlap test.
                                    ' The scan is not stopped after a snap, so a later anchor
                                    ' within range of the new position would snap the piece again
                                    ' and overwrite chiffre2d.
                                    triangle61_3.Top = ctrl.Top
                                    triangle61_3.Left = ctrl.Left + 30
                                    triangle61_3.Enabled = False
                                    trg1 = 1

                                Else

                                    ' On rejection the piece goes back to triangle61_2's position
                                    ' and the handler ends, with no form opened and nothing
                                    ' counted.
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Neighbours are checked only after an accepted anchor, and with exact coordinates,
        ' because the piece now sits exactly on the anchor's grid.
        If trg1 = 1 Then

            ' Same even-suffix name walk as the anchor search, but without the height limit. Any
            ' placed piece in the right spot counts, wherever it is on the panel.
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' This test reads the candidate's g side: a placed piece exactly
                                ' 30 px to the right of this one at the same Top.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact match only. Example: this piece at Left 340, Top 195
                                ' matches a placed control at Left 370, Top 195.
                                If triangle61_3.Left + 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then

                                    ' Any colour from 1 to 4 is accepted on this side; any other
                                    ' value undoes the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffreg from this chiffrage call becomes the right
                                        ' neighbour's number for the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoing the drop also sets Enabled back to True, because
                                        ' the anchor step had already disabled the piece. Without
                                        ' it the piece would stay disabled away from any anchor.
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Runs only after an accepted anchor, and independently of whether a right neighbour was
        ' found.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                ' This test reads the candidate's h side for a piece directly
                                ' below.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Directly below means the same Left and a Top exactly 53 px
                                ' lower. Example: this piece at Top 195 matches a placed control
                                ' at Top 248.
                                If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then

                                    ' Only colours 3 and 4 are accepted from below; anything else
                                    ' undoes the snap and re-enables the piece.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffreh becomes the lower neighbour's number for the
                                        ' third row.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        ' Same rollback as for a bad right neighbour: back to
                                        ' triangle61_2's position, enabled again, handler ends.
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Overlap guard, run whether or not a snap happened. Odd-suffixed names are tested for a
        ' placed control at exactly the same Top and Left. This piece is itself one of those
        ' names, so it is excluded by name. A hit aborts the drop before any form is opened or
        ' anything counted.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Exact coordinates only: a piece a few pixels off is not treated as
                            ' overlapping.
                            If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle61_3" Then

                                ' The piece is re-enabled because a snap in this pass may have
                                ' disabled it.
                                triangle61_3.Enabled = True
                                triangle61_3.Top = triangle61_2.Top
                                triangle61_3.Left = triangle61_2.Left
                                triangle61_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' With an anchor accepted, a new calculseul form is created and shown for each successful
        ' drop. Show does not wait for the form to close, so the handler goes on filling its
        ' labels and finishes straight away.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul

            calculseul1.Show()
            ' Timer2 is started and valide is set to "1" as soon as the form is shown, before its
            ' labels are filled.
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation selects the exercise: 1 is addition in a fixed order, 2 and 4 put the
            ' larger number first, and 3 is multiplication with a random order. Any other value
            ' leaves the first row's operand and sign labels unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            Else
                If operation = 2 Then

                    ' Example: chiffre2d 3 and chiffre1g 5 give the row 5 - 3. Equal numbers take
                    ' the Else branch and give the same pair either way.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"

                Else
                    ' Multiplication draws a fresh random order for each row, so the rows of one
                    ' form can be ordered differently.
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' yields 1 or 2 with equal odds. Example: 0.73 gives 2.46, so mul is 2 and
                        ' this piece's number is shown first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"

                    Else
                        ' Division uses the same larger-first rule as subtraction, with ":" as the
                        ' sign.
                        If operation = 4 Then

                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If


            ' The second row pairs the right neighbour's number with this piece's right-side 1,
            ' using the same operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then

                        ' Example: chiffre3g 4 and chiffre1d 1 give 4 - 1; ties are harmless for
                        ' the same reason as in the first row.
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        ' Randomize reseeds from the timer before each draw, and mul is reused as
                        ' a scratch value for each row.
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    calculseul1.chiffre3.Text = chiffre3g
                                    calculseul1.chiffre4.Text = chiffre1d
                                Else
                                    calculseul1.chiffre3.Text = chiffre1d
                                    calculseul1.chiffre4.Text = chiffre3g
                                End If
                                calculseul1.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' The third row pairs the lower neighbour's number with this piece's bottom-side 6.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then

                        ' Larger first, as in the other subtraction rows. Example: chiffre4h 2
                        ' gives 6 - 2.
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        ' Same coin flip as the other rows; a result of 2 puts 6 first.
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4h
                                calculseul1.chiffre6.Text = chiffre1b
                            Else
                                calculseul1.chiffre5.Text = chiffre1b
                                calculseul1.chiffre6.Text = chiffre4h
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            ' Division row: the larger of the two numbers is shown first with ":".
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calculseul1.chiffre5.Text = chiffre4h
                                    calculseul1.chiffre6.Text = chiffre1b
                                Else
                                    calculseul1.chiffre5.Text = chiffre1b
                                    calculseul1.chiffre6.Text = chiffre4h
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A side with no accepted neighbour shows "/" for both operands and the result, and
            ' its result box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            ' The same blanking applies to the third row when no piece below was accepted.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total is blanked only when neither neighbour matched. With at least one extra
            ' row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, every filled row gets nombrechiffre followed by " x" in
            ' front of both operands (for example 10 gives "10 x"). Rows without a neighbour keep
            ' their m labels unchanged.
            If chiffremultiple = 1 Then

                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                ' The m3/m4 and m5/m6 pairs follow the same flags that decided which rows were
                ' filled.
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Case 2 runs only when no anchor to the left was found. Here the anchor is to the right,
        ' with this piece expected 30 px to its left.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This anchor is read on its g side, the side facing this piece in
                                ' this case.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 310 gives a target Left of 280. A
                                ' piece at Left 288 differs by 8 and snaps, while one at Left 292
                                ' differs by 12 and does not.
                                If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left - 30) <= 10 And triangle61_3.Left - (ctrl.Left - 30) >= -10 Then

                                    ' All four colour codes are accepted for this contact; other
                                    ' values reject the drop without touching Enabled.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is kept as the anchor's number for the first
                                        ' row of this case.
                                        chiffre2g = chiffreg

                                        triangle61_3.Top = ctrl.Top
                                        ' This places the piece exactly 30 px left of the anchor,
                                        ' the mirror of case 1.
                                        triangle61_3.Left = ctrl.Left - 30
                                        triangle61_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else

                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The side neighbour here is on the left, so the tests mirror case 1's right-neighbour
            ' check.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' A placed piece exactly 30 px to the left at the same Top is
                                    ' read on its d side.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: this piece at Left 280, Top 195 matches a control
                                    ' at Left 250, Top 195.
                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        ' Only colours 2 and 4 pass here, the same pair accepted
                                        ' for d sides in case 1.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffred becomes the left neighbour's number for the
                                            ' second row of this case.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' Rolling back also re-enables the piece, because the
                                            ' anchor step disabled it.
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The check for a piece below is identical to case 1: same Left, Top 53 px lower,
            ' colours 3 or 4 on the h side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    ' This test reads the h side of the candidate below.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' Exact match only, as in case 1. Example: Top 195 matches
                                    ' 248.
                                    If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then


                                        ' Any other colour undoes this case's snap and ends the
                                        ' handler.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' The restore point is always triangle61_2's position,
                                            ' whichever case rejected the drop.
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The overlap guard runs here even when trg2 stayed 0, that is when neither side case
            ' found an anchor. It can then send back a piece that overlaps exactly but never
            ' snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The piece is excluded by its own name, because it matches its
                                ' own position.
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle61_3" Then

                                    triangle61_3.Enabled = True
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The form is filled like case 1 but with the sides swapped.
            If trg2 = 1 Then

                Dim calculseul1 As New calculseul

                calculseul1.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                ' The first row pairs the right anchor's g number with this piece's right-side 1,
                ' and the second row pairs the left neighbour's d number with left-side 5.
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d
                    calculseul1.signe1.Text = "+"

                Else
                    ' Example: chiffre2g 7 and chiffre1d 1 give 7 - 1.
                    If operation = 2 Then

                        If chiffre2g > chiffre1d Then
                            calculseul1.chiffre1.Text = chiffre2g
                            calculseul1.chiffre2.Text = chiffre1d
                        Else
                            calculseul1.chiffre1.Text = chiffre1d
                            calculseul1.chiffre2.Text = chiffre2g
                        End If
                        calculseul1.signe1.Text = "-"

                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)


                            If mul = 1 Then
                                calculseul1.chiffre1.Text = chiffre2g
                                calculseul1.chiffre2.Text = chiffre1d
                            Else
                                calculseul1.chiffre1.Text = chiffre1d
                                calculseul1.chiffre2.Text = chiffre2g
                            End If
                            calculseul1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul1.chiffre1.Text = chiffre2g
                                    calculseul1.chiffre2.Text = chiffre1d
                                Else
                                    calculseul1.chiffre1.Text = chiffre1d
                                    calculseul1.chiffre2.Text = chiffre2g
                                End If

                                calculseul1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row compares chiffre3d, from the left neighbour, with this piece's
                ' left-side 5.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                calculseul1.chiffre3.Text = chiffre3d
                                calculseul1.chiffre4.Text = chiffre1g
                            Else
                                calculseul1.chiffre3.Text = chiffre1g
                                calculseul1.chiffre4.Text = chiffre3d
                            End If
                            calculseul1.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then
                                    calculseul1.chiffre3.Text = chiffre3d
                                    calculseul1.chiffre4.Text = chiffre1g
                                Else
                                    calculseul1.chiffre3.Text = chiffre1g
                                    calculseul1.chiffre4.Text = chiffre3d
                                End If
                                calculseul1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul1.chiffre3.Text = chiffre3d
                                        calculseul1.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul1.chiffre3.Text = chiffre1g
                                        calculseul1.chiffre4.Text = chiffre3d
                                    End If
                                    calculseul1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row is the same as case 1: the number of the piece below against
                ' bottom-side 6.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4h > chiffre1b Then
                                calculseul1.chiffre5.Text = chiffre4h
                                calculseul1.chiffre6.Text = chiffre1b
                            Else
                                calculseul1.chiffre5.Text = chiffre1b
                                calculseul1.chiffre6.Text = chiffre4h
                            End If
                            calculseul1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre5.Text = chiffre4h
                                    calculseul1.chiffre6.Text = chiffre1b
                                Else
                                    calculseul1.chiffre5.Text = chiffre1b
                                    calculseul1.chiffre6.Text = chiffre4h
                                End If
                                calculseul1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul1.chiffre5.Text = chiffre4h
                                        calculseul1.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul1.chiffre5.Text = chiffre1b
                                        calculseul1.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul1.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Rows without a neighbour are blanked exactly as in case 1.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If

                ' The total is disabled only when both extra rows are absent.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule as in case 1.
                If chiffremultiple = 1 Then

                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Case 3 runs only when neither side anchor was found. Here the anchor lies below, with
        ' this piece expected 53 px above it.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' This anchor is read on its h side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' T - C + 53 within ±10 means T lies between C - 63 and C - 43.
                                ' Example: an anchor at Top 300 and a piece at Top 250 give 3, so
                                ' the piece snaps to Top 247 at the anchor's Left, provided the
                                ' Left difference is also within ±10.
                                If triangle61_3.Top - ctrl.Top + 53 <= 10 And triangle61_3.Top - ctrl.Top + 53 >= -10 And triangle61_3.Left - ctrl.Left <= 10 And triangle61_3.Left - ctrl.Left >= -10 Then


                                    ' Only colours 3 and 4 accept a piece resting on top; any
                                    ' other value rejects the drop.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffreh becomes the anchor's number for the first row
                                        ' of this case.
                                        chiffre2h = chiffreh

                                        ' This puts the piece exactly 53 px above the anchor, so
                                        ' the side tests below can use exact equality.
                                        triangle61_3.Top = ctrl.Top - 53
                                        triangle61_3.Left = ctrl.Left
                                        triangle61_3.Enabled = False
                                        trg3 = 1
                                    Else

                                        ' On rejection the piece returns to triangle61_2's
                                        ' position without a count, as in the other cases.
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' The side neighbours are checked only after the anchor below has been accepted.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    ' The left-hand candidate is read on its d side, the same side
                                    ' used for left neighbours in case 2.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' A placed piece exactly 30 px to the left at the same Top is
                                    ' tested.
                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        ' Only colours 2 and 4 pass; any other value re-enables
                                        ' the piece and restores it to the start position.
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            ' chiffred is kept as chiffre3d for the second row of
                                            ' this case.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Enabled is set back to True because the anchor step
                                            ' disabled the piece.
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This runs after the left-neighbour scan, again only when an anchor below was
            ' accepted.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    ' The right-hand candidate is read on its g side.
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A placed piece exactly 30 px to the right at the same Top is
                                    ' tested.
                                    If triangle61_3.Left + 30 = ctrl3.Left And triangle61_3.Top = ctrl3.Top Then
                                        ' AFFICHER CHIFFRE pour defaut triangle3
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Same exact-overlap guard as the other cases; it runs even when no anchor below was
            ' accepted.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Any odd-suffixed placed piece at exactly this position aborts
                                ' the drop, except this piece itself.
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle61_3" Then

                                    triangle61_3.Enabled = True
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A form opens only when the anchor below was accepted.
            If trg3 = 1 Then

                Dim calculseul1 As New calculseul

                calculseul1.Show()
                Timer2.Enabled = True

                valide.Text = "1"

                ' The first row pairs the anchor's h number with this piece's bottom-side 6.
                ' Example: with addition, chiffre2h 2 gives 2 + 6.
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2h
                    calculseul1.chiffre2.Text = chiffre1b
                    calculseul1.signe1.Text = "+"

                Else
                    If operation = 2 Then

                        ' Larger first. Example: chiffre2h 8 gives 8 - 6.
                        If chiffre2h > chiffre1b Then
                            calculseul1.chiffre1.Text = chiffre2h
                            calculseul1.chiffre2.Text = chiffre1b
                        Else
                            calculseul1.chiffre1.Text = chiffre1b
                            calculseul1.chiffre2.Text = chiffre2h
                        End If
                        calculseul1.signe1.Text = "-"

                    Else
                        ' Same coin flip as the other multiplication rows.
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)


                            If mul = 1 Then
                                calculseul1.chiffre1.Text = chiffre2h
                                calculseul1.chiffre2.Text = chiffre1b
                            Else
                                calculseul1.chiffre1.Text = chiffre1b
                                calculseul1.chiffre2.Text = chiffre2h
                            End If
                            calculseul1.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculseul1.chiffre1.Text = chiffre2h
                                    calculseul1.chiffre2.Text = chiffre1b
                                Else
                                    calculseul1.chiffre1.Text = chiffre1b
                                    calculseul1.chiffre2.Text = chiffre2h
                                End If

                                calculseul1.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row pairs chiffre3d, from the left neighbour, with this piece's
                ' left-side 5.
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    Else
                        ' Example: chiffre3d 2 against 5 gives 5 - 2.
                        If operation = 2 Then

                            If chiffre3d > chiffre1g Then
                                calculseul1.chiffre3.Text = chiffre3d
                                calculseul1.chiffre4.Text = chiffre1g
                            Else
                                calculseul1.chiffre3.Text = chiffre1g
                                calculseul1.chiffre4.Text = chiffre3d
                            End If
                            calculseul1.signe2.Text = "-"
                        Else
                            ' A new random draw, independent of the first row's.
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)


                                If mul = 1 Then
                                    calculseul1.chiffre3.Text = chiffre3d
                                    calculseul1.chiffre4.Text = chiffre1g
                                Else
                                    calculseul1.chiffre3.Text = chiffre1g
                                    calculseul1.chiffre4.Text = chiffre3d
                                End If
                                calculseul1.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calculseul1.chiffre3.Text = chiffre3d
                                        calculseul1.chiffre4.Text = chiffre1g
                                    Else
                                        calculseul1.chiffre3.Text = chiffre1g
                                        calculseul1.chiffre4.Text = chiffre3d
                                    End If

                                    calculseul1.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                        calculseul1.signe3.Text = "+"
                    Else
                        If operation = 2 Then

                            If chiffre4h > chiffre1b Then
                                calculseul1.chiffre5.Text = chiffre4h
                                calculseul1.chiffre6.Text = chiffre1b
                            Else
                                calculseul1.chiffre5.Text = chiffre1b
                                calculseul1.chiffre6.Text = chiffre4h
                            End If
                            calculseul1.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul1.chiffre5.Text = chiffre4h
                                    calculseul1.chiffre6.Text = chiffre1b
                                Else
                                    calculseul1.chiffre5.Text = chiffre1b
                                    calculseul1.chiffre6.Text = chiffre4h
                                End If
                                calculseul1.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul1.chiffre5.Text = chiffre4h
                                        calculseul1.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul1.chiffre5.Text = chiffre1b
                                        calculseul1.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul1.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The side row is blanked and its result box disabled when no side neighbour was
                ' accepted.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If

                ' The total is disabled only when neither extra row is filled.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rule as in the other cases.
                If chiffremultiple = 1 Then

                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The count goes up by one for each successful drop, whichever case snapped, and compteur
        ' shows the running total. Aborted drops left the handler earlier and are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no case found an anchor, the piece goes back to triangle61_2's position and nothing
        ' is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_3.Top = triangle61_2.Top
            triangle61_3.Left = triangle61_2.Left
        End If
    End Sub

End Class
