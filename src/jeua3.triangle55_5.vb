' Handles the release of the triangle55_5 piece on Panel1 and tries to attach it to a triangle
' that is already placed, in one of three ways: to the right of it, to the left of it, or above
' it. It snaps the piece into place when it lands within 10 pixels of the matching spot and the
' colour code of the touching side is allowed. After a snap it checks the piece's other sides for
' placed neighbours and rejects the move if another piece already holds the same spot. It then
' opens a calculseul form that pairs each matched neighbour's side number with this piece's own
' side values 8, 5 and 1, using the arithmetic chosen by the operation field. Any rejection puts
' the piece back at triangle55_2's position and leaves the handler at once. All exchange with the
' rest of the form goes through shared fields: couleur1 or chiffre is set just before
' couleur_triangle() or chiffrage() is called, and couleur, chiffreg, chiffred or chiffreh is read
' right after, so that order must be kept.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

#Region "Triangle 55_5"
    ''' <summary>
    ''' Runs in stages: anchor scan, neighbour scans, overlap scan, result form, then counter. The
    ''' three anchor attempts go right, then left, then above. Each later attempt runs only when all
    ''' earlier ones found nothing, so at most one of trg1, trg2 and trg3 ends as 1.
    ''' </summary>
    Private Sub triangle55_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_5.MouseUpEvent
        ' The right button swaps in triangle55_6 and brings it to the front. The rest of the handler
        ' does not run after a right release.
        If e.button = 2 Then
            triangle55_5.Visible = False
            triangle55_6.Visible = True
            triangle55_6.BringToFront()
            Exit Sub
        End If

   
        ' _mouseDown is cleared only for the left button. Any other button code except 2 still
        ' runs all the placement logic below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' The flags are reset on every release. trgN marks a successful anchor for way N, trdN a
        ' matched side neighbour and trhN a matched neighbour below. The form rows and the final
        ' fallback are chosen from these values alone.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the numbers on this piece's own three sides. Each is paired with the number
        ' read from whichever neighbour touches that side.
        chiffre1g = 8 : chiffre1d = 5 : chiffre1b = 1

        'trg1
        For a = 1 To 61
            ' Only even-numbered pieces (suffix 2, 4 or 6) of the 61 groups are candidate anchors.
            ' Odd-numbered ones are checked only by the overlap scan further down.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Every control in Panel1 is compared against each of the 183 built names, so an
                ' anchor is found by name match rather than by direct lookup.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as already placed. A control must also sit
                        ' more than one triangle1_1 height above socle1's top to serve as an
                        ' anchor; the neighbour scans below do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the index, so "triangle12_4" gives "coul12_4d". The "d" suffix
                            ' selects the anchor's right side, which the piece will touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() is called for every placed candidate, even far
                            ' away ones. Its result is only used when the proximity test below
                            ' passes.
                            couleur_triangle()
                            ' The piece must be within 10 pixels of the spot 30 pixels right of
                            ' the anchor. Example: anchor at Left 200, Top 100 and piece released
                            ' at Left 236, Top 95 gives 236 − 230 = 6 and 95 − 100 = −5, both in
                            ' range.
                            If (triangle55_5.Top - ctrl.Top <= 10 And triangle55_5.Top - ctrl.Top >= -10) And (triangle55_5.Left - (ctrl.Left + 30) <= 10 And triangle55_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 3 and 4 accept a piece on this side. Any other
                                ' code near the piece is a hard rejection and ends the handler.
                                If couleur = 3 Or couleur = 4 Then


                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's right-side number is kept in chiffre2d and
                                    ' later paired with this piece's left value chiffre1g in the
                                    ' first form row.
                                    chiffre2d = chiffred


                                    ' The piece is snapped to the exact position so the neighbour
                                    ' scans below can use exact equality instead of a tolerance.
                                    ' In the example above it moves to Left 230, Top 100.
                                    triangle55_5.Top = ctrl.Top
                                    triangle55_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is how every scan
                                    ' here recognises placed pieces. The loops keep running, so
                                    ' later candidates are compared against the snapped position.
                                    triangle55_5.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour sends the piece back to triangle55_2's spot.
                                    ' Enabled is not touched here, so a piece already disabled by
                                    ' an earlier snap in this same scan stays disabled.
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left

                                    ' Leaving here skips the form, the counter and the final
                                    ' fallback.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Looks for a placed neighbour touching the piece's right side, exactly 30 pixels to its
        ' right on the same row.
        If trg1 = 1 Then


            'trd1
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' Here the "g" suffix is used, since it is the neighbour's left
                                ' side that meets the piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle55_5.Left + 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then


                                    ' Left sides accept colour codes 2 and 4. A mismatch undoes
                                    ' the snap that was already made.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else


                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        ' The piece was disabled at the snap, so it is re-enabled
                                        ' here to count as unplaced again.
                                        triangle55_5.Enabled = True

                                        Exit Sub



                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a neighbour directly below, whose top is exactly 53 pixels lower at the same
        ' Left. Example: piece at Top 100 matches a placed triangle at Top 153.
        If trg1 = 1 Then
            'trh1

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle55_5.Top + 53 = ctrl3.Top And triangle55_5.Left = ctrl3.Left Then


                                    ' A bottom contact accepts any colour code from 1 to 4. Any
                                    ' other value rejects the whole move.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The neighbour's top-side number goes to chiffre4h and is
                                        ' paired with chiffre1b in the third form row.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else


                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left
                                        triangle55_5.Enabled = True

                                        Exit Sub



                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Ecrire l'addition

        End If

        ' Overlap guard: only odd-suffixed pieces (1, 3, 5) are compared here. If one that is
        ' placed sits at exactly the same Top and Left, the move is undone.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle55_5 itself has an odd suffix and is disabled once snapped,
                            ' so without the name exclusion it would always match its own
                            ' position.
                            If (triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left) And Not ctrl4.Name = "triangle55_5" Then
                                ' Enabled is set both before and after moving the piece back, so
                                ' it ends unplaced whatever the order.
                                triangle55_5.Enabled = True
                                triangle55_5.Top = triangle55_2.Top
                                triangle55_5.Left = triangle55_2.Left
                                triangle55_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' The form is built only after all checks have passed. Each row holds one pairing: row 1
        ' is the anchor contact, row 2 the side neighbour and row 3 the bottom neighbour.
        If trg1 = 1 Then
            Dim additiong As calculseul = New calculseul

            additiong.Show()

            ' operation 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any other value leaves
            ' the row's numbers and sign unset.
            If operation = 1 Then
                additiong.chiffre1.Text = chiffre2d
                additiong.chiffre2.Text = chiffre1g

                additiong.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 3 and chiffre1g =
                ' 8 the row reads 8 − 3. Equal values fall to the Else branch.
                If chiffre2d > chiffre1g Then
                    additiong.chiffre1.Text = chiffre2d
                    additiong.chiffre2.Text = chiffre1g
                Else
                    additiong.chiffre1.Text = chiffre1g
                    additiong.chiffre2.Text = chiffre2d
                End If



                additiong.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Int(2 * Rnd() + 1) yields 1 or 2, because Rnd is below 1. This picks at random
                ' which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    additiong.chiffre1.Text = chiffre2d
                    additiong.chiffre2.Text = chiffre1g
                Else
                    additiong.chiffre1.Text = chiffre1g
                    additiong.chiffre2.Text = chiffre2d
                End If

                additiong.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger value first, using the same rule as subtraction.
                If chiffre2d > chiffre1g Then
                    additiong.chiffre1.Text = chiffre2d
                    additiong.chiffre2.Text = chiffre1g
                Else
                    additiong.chiffre1.Text = chiffre1g
                    additiong.chiffre2.Text = chiffre2d
                End If

                additiong.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left-side number chiffre3g with this piece's right
            ' value chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    additiong.chiffre3.Text = chiffre3g
                    additiong.chiffre4.Text = chiffre1d
                    additiong.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        additiong.chiffre3.Text = chiffre3g
                        additiong.chiffre4.Text = chiffre1d
                    Else
                        additiong.chiffre3.Text = chiffre1d
                        additiong.chiffre4.Text = chiffre3g
                    End If


                    additiong.signe2.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        additiong.chiffre3.Text = chiffre3g
                        additiong.chiffre4.Text = chiffre1d
                    Else
                        additiong.chiffre3.Text = chiffre1d
                        additiong.chiffre4.Text = chiffre3g
                    End If

                    additiong.signe2.Text = "x"

                ElseIf operation = 4 Then
                 
                    If chiffre3g > chiffre1d Then
                        additiong.chiffre3.Text = chiffre3g
                        additiong.chiffre4.Text = chiffre1d
                    Else
                        additiong.chiffre3.Text = chiffre1d
                        additiong.chiffre4.Text = chiffre3g
                    End If

                    additiong.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the bottom neighbour's number with this piece's bottom value 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    additiong.chiffre5.Text = chiffre4h
                    additiong.chiffre6.Text = chiffre1b
                    additiong.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        additiong.chiffre5.Text = chiffre4h
                        additiong.chiffre6.Text = chiffre1b
                    Else
                        additiong.chiffre5.Text = chiffre1b
                        additiong.chiffre6.Text = chiffre4h
                    End If

                    additiong.signe3.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        additiong.chiffre5.Text = chiffre4h
                        additiong.chiffre6.Text = chiffre1b
                    Else
                        additiong.chiffre5.Text = chiffre1b
                        additiong.chiffre6.Text = chiffre4h
                    End If

                    additiong.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        additiong.chiffre5.Text = chiffre4h
                        additiong.chiffre6.Text = chiffre1b
                    Else
                        additiong.chiffre5.Text = chiffre1b
                        additiong.chiffre6.Text = chiffre4h
                    End If

                    additiong.signe3.Text = ":"

                End If
            End If
            ' An unmatched row is shown as "/" and its result box is disabled, so only rows that
            ' have a real contact can be answered.
            If trd1 = 0 Then


                additiong.chiffre3.Text = "/"
                additiong.chiffre4.Text = "/"
                additiong.resultat2.Text = "/"
                additiong.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                additiong.chiffre5.Text = "/"
                additiong.chiffre6.Text = "/"
                additiong.resultat3.Text = "/"
                additiong.resultat3.Enabled = False
            End If

            ' The total is disabled only when row 1 is the sole row, since there is nothing to add
            ' up.
            If trd1 = 0 And trh1 = 0 Then
                additiong.total.Text = "/"
                additiong.total.Enabled = False
            End If

            ' With chiffremultiple = 1 every filled row gets a nombrechiffre multiplier label,
            ' while the "/" rows stay without one.
            If chiffremultiple = 1 Then
                additiong.m1.Text = nombrechiffre & " x"
                additiong.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    additiong.m3.Text = nombrechiffre & " x"
                    additiong.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    additiong.m5.Text = nombrechiffre & " x"
                    additiong.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If

        ' Second way, tried only when no right-side anchor was found: the piece is placed 30
        ' pixels to the left of a placed triangle.
        If trg1 = 0 Then

            'trg2
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The piece now touches the anchor's left side, so the "g" code is
                                ' read and codes 2 and 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and piece released at Left
                                ' 165, Top 104 gives 165 − 170 = −5 and 4, so it snaps to Left
                                ' 170.
                                If (triangle55_5.Top - ctrl.Top <= 10 And triangle55_5.Top - ctrl.Top >= -10) And (triangle55_5.Left - (ctrl.Left - 30) <= 10 And triangle55_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-side number is paired with this
                                        ' piece's right value chiffre1d in row 1.
                                        chiffre2g = chiffreg

                                        triangle55_5.Top = ctrl.Top
                                        triangle55_5.Left = ctrl.Left - 30
                                        triangle55_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this way. The handler itself never
                                        ' resets it or reads it.
                                        gauche = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now on the left, its other side neighbour is 30 pixels further left,
            ' and the "d" code of that neighbour must be 3 or 4.
            If trg2 = 1 Then


                'trd2
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle55_5.Left - 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's right-side number is paired
                                            ' with this piece's left value chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Bottom-neighbour check, the same as the one in the first way, using the 53-pixel
            ' offset and colour codes 1 to 4.
            If trg2 = 1 Then
                'trh2

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle55_5.Top + 53 = ctrl3.Top And triangle55_5.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap guard runs whenever the first way failed, even if this way also found
            ' no anchor. In that case the piece is unplaced and the guard only compares its
            ' unsnapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left) And Not ctrl4.Name = "triangle55_5" Then
                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The form layout matches the first way, but rows 1 and 2 use the mirrored pairs
            ' chiffre2g with chiffre1d and chiffre3d with chiffre1g.
            If trg2 = 1 Then

                'Ecrire l'addition

                Dim additiond As calculseul = New calculseul

                additiond.Show()

                If operation = 1 Then
                    additiond.chiffre1.Text = chiffre2g
                    additiond.chiffre2.Text = chiffre1d

                    additiond.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first for subtraction, so chiffre2g = 2 against
                    ' chiffre1d = 5 reads 5 − 2.
                    If chiffre2g > chiffre1d Then
                        additiond.chiffre1.Text = chiffre2g
                        additiond.chiffre2.Text = chiffre1d
                    Else
                        additiond.chiffre1.Text = chiffre1d
                        additiond.chiffre2.Text = chiffre2g
                    End If


                    additiond.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' Randomize reseeds from the timer before each draw, and the 1 or 2 result
                    ' decides the factor order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)


                    If mul = 1 Then
                        additiond.chiffre1.Text = chiffre2g
                        additiond.chiffre2.Text = chiffre1d
                    Else
                        additiond.chiffre1.Text = chiffre1d
                        additiond.chiffre2.Text = chiffre2g
                    End If
                    additiond.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        additiond.chiffre1.Text = chiffre2g
                        additiond.chiffre2.Text = chiffre1d
                    Else
                        additiond.chiffre1.Text = chiffre1d
                        additiond.chiffre2.Text = chiffre2g
                    End If

                    additiond.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour scan matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        additiond.chiffre3.Text = chiffre3d
                        additiond.chiffre4.Text = chiffre1g
                        additiond.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            additiond.chiffre3.Text = chiffre3d
                            additiond.chiffre4.Text = chiffre1g
                        Else
                            additiond.chiffre3.Text = chiffre1g
                            additiond.chiffre4.Text = chiffre3d
                        End If


                        additiond.signe2.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            additiond.chiffre3.Text = chiffre3d
                            additiond.chiffre4.Text = chiffre1g
                        Else
                            additiond.chiffre3.Text = chiffre1g
                            additiond.chiffre4.Text = chiffre3d
                        End If


                        additiond.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            additiond.chiffre3.Text = chiffre3d
                            additiond.chiffre4.Text = chiffre1g
                        Else
                            additiond.chiffre3.Text = chiffre1g
                            additiond.chiffre4.Text = chiffre3d
                        End If


                        additiond.signe2.Text = ":"
                    End If

                End If

                ' Row 3 uses the bottom neighbour's number against chiffre1b, the same as in the
                ' other ways.
                If trh2 = 1 Then
                    If operation = 1 Then
                        additiond.chiffre5.Text = chiffre4h
                        additiond.chiffre6.Text = chiffre1b
                        additiond.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            additiond.chiffre5.Text = chiffre4h
                            additiond.chiffre6.Text = chiffre1b
                        Else
                            additiond.chiffre5.Text = chiffre1b
                            additiond.chiffre6.Text = chiffre4h
                        End If


                        additiond.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            additiond.chiffre5.Text = chiffre4h
                            additiond.chiffre6.Text = chiffre1b
                        Else
                            additiond.chiffre5.Text = chiffre1b
                            additiond.chiffre6.Text = chiffre4h
                        End If


                        additiond.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            additiond.chiffre5.Text = chiffre4h
                            additiond.chiffre6.Text = chiffre1b
                        Else
                            additiond.chiffre5.Text = chiffre1b
                            additiond.chiffre6.Text = chiffre4h
                        End If


                        additiond.signe3.Text = ":"
                    End If
                End If

                ' Rows without a match are shown as "/" and their result boxes are locked.
                If trd2 = 0 Then

                    additiond.chiffre3.Text = "/"
                    additiond.chiffre4.Text = "/"
                    additiond.resultat2.Text = "/"
                    additiond.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    additiond.chiffre5.Text = "/"
                    additiond.chiffre6.Text = "/"
                    additiond.resultat3.Text = "/"
                    additiond.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    additiond.total.Text = "/"
                    additiond.total.Enabled = False
                End If

                ' Multiplier labels are added for row 1 and for each filled row only.
                If chiffremultiple = 1 Then
                    additiond.m1.Text = nombrechiffre & " x"
                    additiond.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        additiond.m3.Text = nombrechiffre & " x"
                        additiond.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        additiond.m5.Text = nombrechiffre & " x"
                        additiond.m6.Text = nombrechiffre & " x"


                    End If
                End If

            End If

        End If

        ' Third way, tried only when both side placements failed: the piece is placed 53 pixels
        ' above a placed triangle at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            'trg3
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "h" code is read, and any code from 1 to 4 accepts
                                ' the piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical test adds 53 to cover the height offset. Example:
                                ' anchor at Top 153, Left 230 and piece released at Top 96, Left
                                ' 225 gives 96 − 153 + 53 = −4 and −5, so it snaps to Top 100,
                                ' Left 230.
                                If triangle55_5.Top - ctrl.Top + 53 <= 10 And triangle55_5.Top - ctrl.Top + 53 >= -10 And triangle55_5.Left - ctrl.Left <= 10 And triangle55_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' The anchor's number is paired with this piece's bottom
                                        ' value chiffre1b in row 1.
                                        chiffre2h = chiffreh

                                        triangle55_5.Top = ctrl.Top - 53
                                        triangle55_5.Left = ctrl.Left
                                        triangle55_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_5.Top = triangle55_2.Top
                                        triangle55_5.Left = triangle55_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks 30 pixels to the left for a placed neighbour whose "d" code is 3 or 4.
            If trg3 = 1 Then


                'trd3
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle55_5.Left - 30 = ctrl2.Left And triangle55_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This second scan looks 30 pixels to the right, using the "g" code with 2 or 4. It
            ' sets the same trd3 flag, so row 2 is shown if either side matched.
            If trg3 = 1 Then
                'trd3
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle55_5.Left + 30 = ctrl3.Left And triangle55_5.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle55_5.Top = triangle55_2.Top
                                            triangle55_5.Left = triangle55_2.Left
                                            triangle55_5.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard against odd-suffixed placed pieces at the exact same spot runs
            ' again for this way.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle55_5.Top = ctrl4.Top And triangle55_5.Left = ctrl4.Left) And Not ctrl4.Name = "triangle55_5" Then
                                    triangle55_5.Enabled = True
                                    triangle55_5.Top = triangle55_2.Top
                                    triangle55_5.Left = triangle55_2.Left
                                    triangle55_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Row 1 of this form pairs the lower anchor's number chiffre2h with chiffre1b.
            If trg3 = 1 Then

                'Ecrire l'addition

                Dim additionb As calculseul = New calculseul

                additionb.Show()

                If operation = 1 Then
                    additionb.chiffre1.Text = chiffre2h
                    additionb.chiffre2.Text = chiffre1b

                    additionb.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction and division the larger of chiffre2h and 1 goes first, and a
                    ' tie keeps chiffre1b first.
                    If chiffre2h > chiffre1b Then
                        additionb.chiffre1.Text = chiffre2h
                        additionb.chiffre2.Text = chiffre1b
                    Else
                        additionb.chiffre1.Text = chiffre1b
                        additionb.chiffre2.Text = chiffre2h
                    End If


                    additionb.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)


                    If mul = 1 Then
                        additionb.chiffre1.Text = chiffre2h
                        additionb.chiffre2.Text = chiffre1b
                    Else
                        additionb.chiffre1.Text = chiffre1b
                        additionb.chiffre2.Text = chiffre2h
                    End If
                    additionb.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        additionb.chiffre1.Text = chiffre2h
                        additionb.chiffre2.Text = chiffre1b
                    Else
                        additionb.chiffre1.Text = chiffre1b
                        additionb.chiffre2.Text = chiffre2h
                    End If
                    additionb.signe1.Text = ":"
                End If

                ' Row 2 is filled when trd3 was set by either side scan, using chiffre3d and
                ' chiffre1g.
                If trd3 = 1 Then

                    If operation = 1 Then
                        additionb.chiffre3.Text = chiffre3d
                        additionb.chiffre4.Text = chiffre1g
                        additionb.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            additionb.chiffre3.Text = chiffre3d
                            additionb.chiffre4.Text = chiffre1g
                        Else
                            additionb.chiffre3.Text = chiffre1g
                            additionb.chiffre4.Text = chiffre3d
                        End If


                        additionb.signe2.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            additionb.chiffre3.Text = chiffre3d
                            additionb.chiffre4.Text = chiffre1g
                        Else
                            additionb.chiffre3.Text = chiffre1g
                            additionb.chiffre4.Text = chiffre3d
                        End If


                        additionb.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            additionb.chiffre3.Text = chiffre3d
                            additionb.chiffre4.Text = chiffre1g
                        Else
                            additionb.chiffre3.Text = chiffre1g
                            additionb.chiffre4.Text = chiffre3d
                        End If

                        additionb.signe2.Text = ":"
                    End If

                End If

                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        additionb.chiffre5.Text = chiffre4h
                        additionb.chiffre6.Text = chiffre1b
                        additionb.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            additionb.chiffre5.Text = chiffre4h
                            additionb.chiffre6.Text = chiffre1b
                        Else
                            additionb.chiffre5.Text = chiffre1b
                            additionb.chiffre6.Text = chiffre4h
                        End If


                        additionb.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            additionb.chiffre5.Text = chiffre4h
                            additionb.chiffre6.Text = chiffre1b
                        Else
                            additionb.chiffre5.Text = chiffre1b
                            additionb.chiffre6.Text = chiffre4h
                        End If

                        additionb.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            additionb.chiffre5.Text = chiffre4h
                            additionb.chiffre6.Text = chiffre1b
                        Else
                            additionb.chiffre5.Text = chiffre1b
                            additionb.chiffre6.Text = chiffre4h
                        End If

                        additionb.signe3.Text = ":"
                    End If
                End If
                ' Any row whose flag is 0 is shown as "/" with its result box disabled.
                If trd3 = 0 Then

                    additionb.chiffre3.Text = "/"
                    additionb.chiffre4.Text = "/"
                    additionb.resultat2.Text = "/"
                    additionb.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    additionb.chiffre5.Text = "/"
                    additionb.chiffre6.Text = "/"
                    additionb.resultat3.Text = "/"
                    additionb.resultat3.Enabled = False

                End If
                ' When only row 1 holds numbers, the total box is blanked with "/" and disabled.
                If trd3 = 0 And trh3 = 0 Then
                    additionb.total.Text = "/"
                    additionb.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the other ways: row 1 always, the
                ' other rows only when their flag is 1.
                If chiffremultiple = 1 Then
                    additionb.m1.Text = nombrechiffre & " x"
                    additionb.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        additionb.m3.Text = nombrechiffre & " x"
                        additionb.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        additionb.m5.Text = nombrechiffre & " x"
                        additionb.m6.Text = nombrechiffre & " x"


                    End If
                End If
            End If

        End If

        'Compteur de triangle tourners
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per successful placement, whichever way matched. Rejections
            ' exit earlier and leave it unchanged.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


        'Si aucun triangle à droite de l'emplacement de base alors remet le triangle55_5 à sa place
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' When no way matched, the piece was never snapped or disabled, so only its position
            ' is restored here.
            triangle55_5.Top = triangle55_2.Top
            triangle55_5.Left = triangle55_2.Left
        End If

    End Sub
#End Region

End Class
