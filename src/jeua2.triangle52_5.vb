' Handles releasing the mouse on the draggable piece triangle52_5 in Panel1: a right click swaps
' it for triangle52_6, while any other release tries to snap it beside an already placed piece.
' Three placements are tried in order (right of, left of, then above a placed even-numbered
' piece), and each is accepted only when the colour code that couleur_triangle leaves in couleur
' matches; the neighbour's edge number is read through chiffrage. After a snap, the remaining side
' and lower neighbours are checked the same way. A colour mismatch near a candidate, or an exact
' overlap with a placed odd-numbered piece, sends the piece back to triangle52_2's position and
' ends the handler. On success a new calculseul form shows one arithmetic row per matched edge,
' built from the shared operation, chiffremultiple and nombrechiffre fields, and compteurtriangle
' is incremented.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle52_5. The working values it uses are class
    ''' fields shared with couleur_triangle and chiffrage: trg1..trh3, couleur1, couleur, chiffre,
    ''' and the chiffre2x/3x/4h numbers. Each step must therefore set the input field before calling
    ''' a helper and read the result field right after, before the next call overwrites it.
    ''' </summary>
    Private Sub triangle52_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_5.MouseUpEvent
        ' Button value 2 is handled before anything else. The piece is hidden and replaced by
        ' triangle52_6, which is brought to the front of Panel1 so it is drawn above its siblings
        ' and receives the next clicks. No snapping, form or counting happens on this release.
        If e.button = 2 Then
            triangle52_5.Visible = False
            triangle52_6.Visible = True
            triangle52_6.BringToFront()
            Exit Sub
        End If
        ' Button value 1 ends the drag by clearing _mouseDown. Any other button value skips this
        ' and still goes through all the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine match flags are cleared on every release. trgN marks that placement attempt N
        ' snapped the piece, and trdN and trhN mark that its side or lower neighbour also matched.
        ' Later blocks decide which form rows to fill from these flags alone, so stale values from
        ' a previous drop would add rows that do not belong.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers this piece contributes: chiffre1g is paired with a neighbour
        ' on its left, chiffre1d with one on its right, and chiffre1b with one below or above it.
        ' Each is combined with the number read from the touching edge of that neighbour.
        chiffre1g = 4
        chiffre1d = 6
        chiffre1b = 2

        'pour le triangle trg :
        For a = 1 To 61

            ' Only even-numbered pieces (suffix _2, _4 or _6 for each index 1 to 61) are
            ' candidates to snap against. Each name is built and then matched by a full pass over
            ' Panel1.Controls, so this scan makes 183 passes over every control.
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If (ctrl.Name = triangle) Then
                        ' A candidate must already be placed, which the code marks by disabling
                        ' it. Its Top must also be less than socle1.Top minus one triangle1_1
                        ' height; pieces lower than that are ignored by this first search.
                        If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid starting at character 9 drops the 8-letter prefix "triangle".
                            ' For triangle12_4 this gives couleur1 = "coul12_4d", naming the right
                            ' edge (d) of that candidate. A length of 12 simply takes the rest of
                            ' the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must be
                            ' assigned first. The call happens for every placed candidate, before
                            ' its position is compared.
                            couleur_triangle()

                            ' The piece must fall within 10 pixels on each axis of the slot 30
                            ' pixels right of the candidate, at the same Top. Example: a candidate
                            ' at Left 200, Top 100 and a release at Left 235, Top 95 give 235 -
                            ' 230 = 5 and 95 - 100 = -5. Both are in range, so the piece snaps.
                            If (triangle52_5.Top - ctrl.Top <= 10) And (triangle52_5.Top - ctrl.Top >= -10) And (triangle52_5.Left - (ctrl.Left + 30) <= 10) And (triangle52_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 3 or 4 on the candidate's right edge accept
                                ' this piece. Any other code inside the tolerance rejects the
                                ' whole drop.
                                If (couleur = 3 Or couleur = 4) Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' The candidate's right-edge number becomes the first operand
                                    ' of the form's first row, paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The piece is moved onto the exact slot. The neighbour checks
                                    ' below compare exact coordinates, so they only find matches
                                    ' after this alignment.
                                    triangle52_5.Top = ctrl.Top
                                    triangle52_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It also makes the piece
                                    ' pass the Enabled = False filter of the overlap scan further
                                    ' down, which is why that scan excludes triangle52_5 by name.
                                    triangle52_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A rejected drop moves the piece to triangle52_2's position
                                    ' and ends the handler with every flag still 0, so no form
                                    ' opens and the counter does not change.
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next

            Next

        Next

        'pour trd
        If trg1 = 1 Then

            ' After a right-side snap, this searches for a placed even-numbered piece directly to
            ' the right of the new position. Unlike the first search, there is no height limit
            ' against socle1 here.
            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' An exact match is required: Left exactly 30 more and the same
                                ' Top. This works because the piece was just aligned to its first
                                ' neighbour.
                                If (triangle52_5.Left + 30 = ctrl2.Left) And (triangle52_5.Top = ctrl2.Top) Then
                                    ' Colour code 1 or 4 on that neighbour's left edge (suffix g)
                                    ' matches. Its number is then read by chiffrage into chiffreg.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' This number is stored as the first operand of the form's
                                        ' second row, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here undoes the snap already made. The piece
                                        ' returns to triangle52_2's position and is enabled again
                                        ' so it can be dragged. The handler then ends before any
                                        ' form is shown, even though the first neighbour matched.
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'pour triangle1 : trh
        If trg1 = 1 Then

            ' The same kind of search, now for a placed even-numbered piece directly below: Top
            ' exactly 53 more and the same Left. It reads that piece's top edge (suffix h).
            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If (triangle52_5.Top + 53 = ctrl3.Top) And (triangle52_5.Left = ctrl3.Left) Then
                                    ' Any colour code from 1 to 4 matches on the h edge; only
                                    ' other codes reject the drop.
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' This number is paired with chiffre1b in the form's third
                                        ' row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        triangle52_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If

        ' Overlap guard over the odd-numbered pieces (suffix _1, _3 or _5). It runs even when trg1
        ' is 0, and in that case it tests the raw release position.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If (ctrl4.Enabled = False) Then
                            ' A placed odd piece at exactly the same Top and Left blocks the drop.
                            ' triangle52_5 is itself odd-numbered and may already be disabled by
                            ' the snap, so it is excluded by name to avoid matching itself.
                            If (triangle52_5.Top = ctrl4.Top) And (triangle52_5.Left = ctrl4.Left) And (Not ctrl4.Name = "triangle52_5") Then
                                triangle52_5.Enabled = True
                                triangle52_5.Top = triangle52_2.Top
                                triangle52_5.Left = triangle52_2.Left
                                triangle52_5.Enabled = True
                                ' Leaving here skips the form and the counter. The piece is left
                                ' enabled at triangle52_2's position.
                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next

        Next

        ' The exercise is built only when the right-side snap succeeded. A new calculseul form is
        ' created and shown on every successful drop, and its fields are filled in after Show.
        If trg1 = 1 Then
            Dim v As New calculseul

            v.Show()

            ' operation selects the sign for every row: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division. For addition, the neighbour's number is written
            ' first. Any other value leaves that row's operands and sign untouched.
            If operation = 1 Then
                v.chiffre1.Text = chiffre2d
                v.chiffre2.Text = chiffre1g
                v.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction, the larger number is written first so the first operand is
                    ' never less than the second. On a tie, the piece's own number chiffre1g goes
                    ' first.
                    If chiffre2d > chiffre1g Then
                        v.chiffre1.Text = chiffre2d
                        v.chiffre2.Text = chiffre1g
                    Else
                        v.chiffre1.Text = chiffre1g
                        v.chiffre2.Text = chiffre2d
                    End If
                    v.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds the generator from the system timer before each draw.
                        Randomize()
                        ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int
                        ' gives 1 or 2, each about half the time. The result only chooses which
                        ' operand is written first.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            v.chiffre1.Text = chiffre2d
                            v.chiffre2.Text = chiffre1g
                        Else
                            v.chiffre1.Text = chiffre1g
                            v.chiffre2.Text = chiffre2d
                        End If
                        v.signe1.Text = "x"
                    Else
                        ' Division uses the same larger-first ordering as subtraction and shows
                        ' ":" as its sign.
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                v.chiffre1.Text = chiffre2d
                                v.chiffre2.Text = chiffre1g
                            Else
                                v.chiffre1.Text = chiffre1g
                                v.chiffre2.Text = chiffre2d
                            End If
                            v.signe1.Text = ":"
                        End If
                    End If

                End If
            End If
            ' Second row: the right neighbour's left-edge number chiffre3g against this piece's
            ' chiffre1d, following the same ordering rules per operation as the first row.
            If trd1 = 1 Then

                If operation = 1 Then
                    v.chiffre3.Text = chiffre3g
                    v.chiffre4.Text = chiffre1d
                    v.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            v.chiffre3.Text = chiffre3g
                            v.chiffre4.Text = chiffre1d
                        Else
                            v.chiffre3.Text = chiffre1d
                            v.chiffre4.Text = chiffre3g
                        End If
                        v.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                v.chiffre3.Text = chiffre3g
                                v.chiffre4.Text = chiffre1d
                            Else
                                v.chiffre3.Text = chiffre1d
                                v.chiffre4.Text = chiffre3g
                            End If
                            v.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    v.chiffre3.Text = chiffre3g
                                    v.chiffre4.Text = chiffre1d
                                Else
                                    v.chiffre3.Text = chiffre1d
                                    v.chiffre4.Text = chiffre3g
                                End If
                                v.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Third row: the lower neighbour's top-edge number chiffre4h against chiffre1b, filled
            ' only when trh1 was set.
            If trh1 = 1 Then
                If operation = 1 Then
                    v.chiffre5.Text = chiffre4h
                    v.chiffre6.Text = chiffre1b
                    v.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            v.chiffre5.Text = chiffre4h
                            v.chiffre6.Text = chiffre1b
                        Else
                            v.chiffre5.Text = chiffre1b
                            v.chiffre6.Text = chiffre4h
                        End If
                        v.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                v.chiffre5.Text = chiffre4h
                                v.chiffre6.Text = chiffre1b
                            Else
                                v.chiffre5.Text = chiffre1b
                                v.chiffre6.Text = chiffre4h
                            End If
                            v.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    v.chiffre5.Text = chiffre4h
                                    v.chiffre6.Text = chiffre1b
                                Else
                                    v.chiffre5.Text = chiffre1b
                                    v.chiffre6.Text = chiffre4h
                                End If
                                v.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row without a matching neighbour has its operands shown as "/" and its answer box
            ' disabled, so it cannot take input.
            If trd1 = 0 Then
                v.chiffre3.Text = "/"
                v.chiffre4.Text = "/"
                v.resultat2.Text = "/"
                v.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                v.chiffre5.Text = "/"
                v.chiffre6.Text = "/"
                v.resultat3.Text = "/"
                v.resultat3.Enabled = False
            End If

            ' When only the first row is present, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                v.total.Text = "/"
                v.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Labels of rows without a neighbour
            ' keep their existing text.
            If chiffremultiple = 1 Then
                v.m1.Text = nombrechiffre & " x"
                v.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    v.m3.Text = nombrechiffre & " x"
                    v.m4.Text = nombrechiffre & " x"
                End If


                If trh1 = 1 Then
                    v.m5.Text = nombrechiffre & " x"
                    v.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, reached only when the right-side snap did not happen. It places the
        ' piece to the left of a placed even-numbered piece and reads that piece's left edge
        ' (suffix g).
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target slot is 30 pixels left of the candidate at the same
                                ' Top, again with 10 pixels of tolerance. Example: a candidate at
                                ' Left 200, Top 100 and a release at Left 178, Top 108 give 178 -
                                ' 170 = 8 and 108 - 100 = 8, so the piece snaps to Left 170, Top
                                ' 100.
                                If (triangle52_5.Top - ctrl.Top <= 10) And (triangle52_5.Top - ctrl.Top >= -10) And (triangle52_5.Left - (ctrl.Left - 30) <= 10) And (triangle52_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Colour 1 or 4 on the candidate's left edge accepts the
                                    ' piece. Anything else rejects the drop and ends the handler.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' This number is paired with chiffre1d in the first row,
                                        ' because this piece's right side faces the candidate.
                                        chiffre2g = chiffreg
                                        triangle52_5.Top = ctrl.Top
                                        triangle52_5.Left = ctrl.Left - 30
                                        triangle52_5.Enabled = False
                                        trg2 = 1

                                        ' Records that the left-side placement was used. It is set
                                        ' only here and stays in the shared field after the
                                        ' handler returns.
                                        gauche = 1

                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            If trg2 = 1 Then

                ' Next, this looks for a placed even-numbered piece further left (Left exactly 30
                ' less, same Top). That piece's right edge (suffix d) must show colour 3 or 4.
                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle52_5.Left - 30 = ctrl2.Left) And (triangle52_5.Top = ctrl2.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' The left neighbour's right-edge number, paired with
                                            ' chiffre1g in the second row.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                ' The lower-neighbour check is identical to the one after the right-side snap and
                ' feeds chiffre4h and trh2.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle52_5.Top + 53 = ctrl3.Top) And (triangle52_5.Left = ctrl3.Left) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            ' Same overlap guard as before. When trg2 is 0, it tests the release position and can
            ' still send the piece back.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then

                                If (triangle52_5.Top = ctrl4.Top) And (triangle52_5.Left = ctrl4.Left) And (Not ctrl4.Name = "triangle52_5") Then
                                    triangle52_5.Enabled = True
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Form for the left-side snap. The rows mirror the first case with sides swapped:
            ' chiffre2g against chiffre1d in the first row, and chiffre3d against chiffre1g in the
            ' second.
            If trg2 = 1 Then
                Dim v As New calculseul

                v.Show()

                If operation = 1 Then
                    v.chiffre1.Text = chiffre2g
                    v.chiffre2.Text = chiffre1d
                    v.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger-first ordering, as in the first case, so the difference is never
                        ' negative.
                        If chiffre2g > chiffre1d Then
                            v.chiffre1.Text = chiffre2g
                            v.chiffre2.Text = chiffre1d
                        Else
                            v.chiffre1.Text = chiffre1d
                            v.chiffre2.Text = chiffre2g
                        End If
                        v.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same 1-or-2 draw as above, choosing only the operand order for
                            ' multiplication.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                v.chiffre1.Text = chiffre2g
                                v.chiffre2.Text = chiffre1d
                            Else
                                v.chiffre1.Text = chiffre1d
                                v.chiffre2.Text = chiffre2g
                            End If
                            v.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    v.chiffre1.Text = chiffre2g
                                    v.chiffre2.Text = chiffre1d
                                Else
                                    v.chiffre1.Text = chiffre1d
                                    v.chiffre2.Text = chiffre2g
                                End If
                                v.signe1.Text = ":"
                            End If
                        End If

                    End If

                End If

                ' Second row, built from the left neighbour's right-edge number and this piece's
                ' chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        v.chiffre3.Text = chiffre3d
                        v.chiffre4.Text = chiffre1g
                        v.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                v.chiffre3.Text = chiffre3d
                                v.chiffre4.Text = chiffre1g
                            Else
                                v.chiffre3.Text = chiffre1g
                                v.chiffre4.Text = chiffre3d
                            End If
                            v.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    v.chiffre3.Text = chiffre3d
                                    v.chiffre4.Text = chiffre1g
                                Else
                                    v.chiffre3.Text = chiffre1g
                                    v.chiffre4.Text = chiffre3d
                                End If
                                v.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        v.chiffre3.Text = chiffre3d
                                        v.chiffre4.Text = chiffre1g
                                    Else
                                        v.chiffre3.Text = chiffre1g
                                        v.chiffre4.Text = chiffre3d
                                    End If
                                    v.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' The third row is filled exactly as in the first case, from chiffre4h and
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        v.chiffre5.Text = chiffre4h
                        v.chiffre6.Text = chiffre1b
                        v.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                v.chiffre5.Text = chiffre4h
                                v.chiffre6.Text = chiffre1b
                            Else
                                v.chiffre5.Text = chiffre1b
                                v.chiffre6.Text = chiffre4h
                            End If
                            v.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    v.chiffre5.Text = chiffre4h
                                    v.chiffre6.Text = chiffre1b
                                Else
                                    v.chiffre5.Text = chiffre1b
                                    v.chiffre6.Text = chiffre4h
                                End If
                                v.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        v.chiffre5.Text = chiffre4h
                                        v.chiffre6.Text = chiffre1b
                                    Else
                                        v.chiffre5.Text = chiffre1b
                                        v.chiffre6.Text = chiffre4h
                                    End If
                                    v.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing neighbours are blanked with "/" and their answer boxes disabled,
                ' matching the first case.
                If trd2 = 0 Then
                    v.chiffre3.Text = "/"
                    v.chiffre4.Text = "/"
                    v.resultat2.Text = "/"
                    v.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    v.chiffre5.Text = "/"
                    v.chiffre6.Text = "/"
                    v.resultat3.Text = "/"
                    v.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    v.total.Text = "/"
                    v.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the first case, limited to the rows
                ' whose flags are set.
                If chiffremultiple = 1 Then
                    v.m1.Text = nombrechiffre & " x"
                    v.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        v.m3.Text = nombrechiffre & " x"
                        v.m4.Text = nombrechiffre & " x"
                    End If


                    If trh2 = 1 Then
                        v.m5.Text = nombrechiffre & " x"
                        v.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side snap happened. It places the piece
        ' directly above a placed even-numbered piece and reads that piece's top edge (suffix h).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The target Top is 53 pixels above the candidate at the same
                                ' Left, with 10 pixels of tolerance. Example: a candidate at Top
                                ' 300, Left 200 and a release at Top 250, Left 205 give 250 - 300
                                ' + 53 = 3 and 205 - 200 = 5, so the piece snaps to Top 247, Left
                                ' 200.
                                If (triangle52_5.Top - ctrl.Top + 53 <= 10) And (triangle52_5.Top - ctrl.Top + 53 >= -10) And (triangle52_5.Left - ctrl.Left <= 10) And (triangle52_5.Left - ctrl.Left >= -10) Then
                                    ' Any colour code from 1 to 4 accepts, as in the
                                    ' lower-neighbour checks.
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' This number is paired with chiffre1b in the first row,
                                        ' because the candidate lies under this piece.
                                        chiffre2h = chiffreh
                                        triangle52_5.Top = ctrl.Top - 53
                                        triangle52_5.Left = ctrl.Left
                                        triangle52_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_5.Top = triangle52_2.Top
                                        triangle52_5.Left = triangle52_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            If trg3 = 1 Then

                ' After stacking, this checks for a placed piece to the left (Left exactly 30
                ' less, same Top) whose right edge shows colour 3 or 4.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle52_5.Left - 30 = ctrl2.Left) And (triangle52_5.Top = ctrl2.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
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

                ' Then it checks for a placed piece to the right (Left exactly 30 more, same Top)
                ' whose left edge shows colour 1 or 4.
                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle52_5.Left + 30 = ctrl3.Left) And (triangle52_5.Top = ctrl3.Top) Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' Both side checks set the same flag trd3, so a match
                                            ' on either side enables the second row.
                                            trd3 = 1
                                        Else
                                            triangle52_5.Top = triangle52_2.Top
                                            triangle52_5.Left = triangle52_2.Left
                                            triangle52_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Overlap guard for the stacked position, with the same self-exclusion by name.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then

                                If (triangle52_5.Top = ctrl4.Top) And (triangle52_5.Left = ctrl4.Left) And (Not ctrl4.Name = "triangle52_5") Then
                                    triangle52_5.Enabled = True
                                    triangle52_5.Top = triangle52_2.Top
                                    triangle52_5.Left = triangle52_2.Left
                                    triangle52_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next

            Next

            ' Form for the stacked placement. The first row uses the lower piece's number
            ' chiffre2h against chiffre1b.
            If trg3 = 1 Then
                Dim v As New calculseul

                v.Show()

                If operation = 1 Then
                    v.chiffre1.Text = chiffre2h
                    v.chiffre2.Text = chiffre1b
                    v.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            v.chiffre1.Text = chiffre2h
                            v.chiffre2.Text = chiffre1b
                        Else
                            v.chiffre1.Text = chiffre1b
                            v.chiffre2.Text = chiffre2h
                        End If
                        v.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                v.chiffre1.Text = chiffre2h
                                v.chiffre2.Text = chiffre1b
                            Else
                                v.chiffre1.Text = chiffre1b
                                v.chiffre2.Text = chiffre2h
                            End If
                            v.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    v.chiffre1.Text = chiffre2h
                                    v.chiffre2.Text = chiffre1b
                                Else
                                    v.chiffre1.Text = chiffre1b
                                    v.chiffre2.Text = chiffre2h
                                End If
                                v.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                ' The second row, when trd3 is set, is built from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        v.chiffre3.Text = chiffre3d
                        v.chiffre4.Text = chiffre1g
                        v.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                v.chiffre3.Text = chiffre3d
                                v.chiffre4.Text = chiffre1g
                            Else
                                v.chiffre3.Text = chiffre1g
                                v.chiffre4.Text = chiffre3d
                            End If
                            v.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    v.chiffre3.Text = chiffre3d
                                    v.chiffre4.Text = chiffre1g
                                Else
                                    v.chiffre3.Text = chiffre1g
                                    v.chiffre4.Text = chiffre3d
                                End If
                                v.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        v.chiffre3.Text = chiffre3d
                                        v.chiffre4.Text = chiffre1g
                                    Else
                                        v.chiffre3.Text = chiffre1g
                                        v.chiffre4.Text = chiffre3d
                                    End If
                                    v.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        v.chiffre5.Text = chiffre4h
                        v.chiffre6.Text = chiffre1b
                        v.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                v.chiffre5.Text = chiffre4h
                                v.chiffre6.Text = chiffre1b
                            Else
                                v.chiffre5.Text = chiffre1b
                                v.chiffre6.Text = chiffre4h
                            End If
                            v.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    v.chiffre5.Text = chiffre4h
                                    v.chiffre6.Text = chiffre1b
                                Else
                                    v.chiffre5.Text = chiffre1b
                                    v.chiffre6.Text = chiffre4h
                                End If
                                v.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        v.chiffre5.Text = chiffre4h
                                        v.chiffre6.Text = chiffre1b
                                    Else
                                        v.chiffre5.Text = chiffre1b
                                        v.chiffre6.Text = chiffre4h
                                    End If
                                    v.signe3.Text = ":"
                                End If
                            End If
                        End If


                    End If

                End If

                ' Rows whose flag is 0 are blanked and their answer boxes disabled, as in the
                ' other two cases.
                If trd3 = 0 Then
                    v.chiffre3.Text = "/"
                    v.chiffre4.Text = "/"
                    v.resultat2.Text = "/"
                    v.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    v.chiffre5.Text = "/"
                    v.chiffre6.Text = "/"
                    v.resultat3.Text = "/"
                    v.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    v.total.Text = "/"
                    v.total.Enabled = False
                End If

                ' Multiplier labels use the same rule as the other cases.
                If chiffremultiple = 1 Then
                    v.m1.Text = nombrechiffre & " x"
                    v.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        v.m3.Text = nombrechiffre & " x"
                        v.m4.Text = nombrechiffre & " x"
                    End If


                    If trh3 = 1 Then
                        v.m5.Text = nombrechiffre & " x"
                        v.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any of the three placements counts as one placed piece. The counter grows by exactly one
        ' per successful release, whichever attempt matched.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            compteurtriangle = compteurtriangle + 1

            ' The updated count is written as text into the compteur control.
            compteur.Text = compteurtriangle

        End If


        ' No placement matched, for example because the release was not within 10 pixels of any
        ' slot. The piece returns to triangle52_2's position. It was not disabled during this
        ' call, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_5.Top = triangle52_2.Top
            triangle52_5.Left = triangle52_2.Left


        End If
    End Sub


End Class
