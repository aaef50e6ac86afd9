' Handles the release of a draggable triangle piece on a board held in Panel1. The handler tries
' to snap the piece against an already placed piece, checks that each touching edge carries an
' accepted colour code, and then opens a calculseul window that turns each pair of touching edge
' numbers into an arithmetic exercise. Three placement cases are tried in order: to the right of
' an anchor, to the left of one, then above one. Each later case runs only if the earlier ones
' found no anchor, and each case keeps its own trg/trd/trh flags. Pieces count as placed when
' Enabled is False. The helpers share form fields: couleur1 or chiffre is set before
' couleur_triangle or chiffrage is called, and couleur, chiffred, chiffreg or chiffreh is read
' right after. Any rejection sends the piece back to triangle36_2's location and leaves the
' handler.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs when the mouse button is released over triangle36_5. After the right-button swap below,
    ''' the body decides where the piece lands and which exercise rows the calculation window gets.
    ''' </summary>
    Private Sub triangle36_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_5.MouseUpEvent
        ' The right button (2) hides this control and brings triangle36_6 to the front. The rest of
        ' the handler does not run.
        If e.button = 2 Then
            triangle36_5.Visible = False
            triangle36_6.Visible = True
            triangle36_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag state. Any button other than 2 still falls through
        ' to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'place hori
        trg1 = 0
        ' All nine flags are cleared on every release. trg1, trg2 and trg3 mark a successful snap
        ' in cases 1, 2 and 3. trd marks a matching side neighbour and trh a matching neighbour
        ' below.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge numbers are fixed here. chiffre1g is paired with the neighbour on
        ' the piece's left side, chiffre1d with the one on its right side, and chiffre1b with the
        ' one below.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1b = 3

        ' Case 1 places the piece 30 px to the right of a placed anchor. Only names with an even
        ' suffix (triangle1_2 to triangle61_6) are tried. Every name is compared against every
        ' control in Panel1, so each name costs a full pass over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A control is an anchor only if it is disabled (placed) and its Top lies
                        ' above socle1.Top minus one triangle height. Pieces at or close to socle1
                        ' are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight-character "triangle" prefix.
                            ' For example, "triangle36_2" gives "36_2", so couleur1 becomes
                            ' "coul36_2d". The length 12 only needs to be long enough to cover the
                            ' suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must lie within -10 to 10 px of the target spot
                            ' (anchor.Top, anchor.Left + 30) on both axes. Example: anchor at Left
                            ' 100, Top 200, piece dropped at Left 137, Top 195 gives offsets 7 and
                            ' -5, so it snaps to Left 130, Top 200.
                            If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And triangle36_5.Left - (ctrl.Left + 30) <= 10 And triangle36_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge accepts only colour codes 3 and 4. If a
                                ' piece in range has any other code, the whole drop is rejected at
                                ' once, even if a piece later in the scan would have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre set to the same key, and
                                    ' the anchor's edge number is read back from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is set to the exact spot and disabled, which marks
                                    ' it as placed. The neighbour checks below use exact equality,
                                    ' so they rely on these snapped coordinates. The scan keeps
                                    ' going after a match, and later controls are compared against
                                    ' the new position.
                                    triangle36_5.Top = ctrl.Top
                                    triangle36_5.Left = ctrl.Left + 30
                                    triangle36_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle36_2's
                                    ' location, and Exit Sub skips every later case, the counter
                                    ' and the calculation window.
                                    triangle36_5.Top = triangle36_2.Top
                                    triangle36_5.Left = triangle36_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' After a snap, this looks for a placed piece exactly 30 px further right at the same Top.
        ' Its g edge now touches the piece's right side. This check has no tolerance, and it does
        ' not apply the socle1 height limit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle36_5.Left + 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
                                    ' A g edge accepts codes 2 and 4. A mismatch undoes the snap:
                                    ' the piece is moved back and re-enabled, because snapping had
                                    ' disabled it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later forms row 2 of the exercise, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        triangle36_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' The same kind of exact search runs straight downward. It looks for a placed piece whose
        ' Top is exactly 53 px lower at the same Left, and reads it through its h key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then
                                    ' Across all cases, a d edge accepts codes 3 or 4, a g edge
                                    ' accepts 2 or 4, and an h edge accepts 1 or 4. Code 4 is
                                    ' therefore accepted on every edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h becomes row 3 of the exercise, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        triangle36_5.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If


        ' This overlap guard checks odd-suffixed pieces (_1, _3, _5). If one of them is placed at
        ' exactly the same Top and Left, the drop is undone. The name test leaves out triangle36_5
        ' itself, which is disabled after snapping. The guard runs whether or not case 1 snapped.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
                                triangle36_5.Enabled = True
                                triangle36_5.Top = triangle36_2.Top
                                triangle36_5.Left = triangle36_2.Left
                                triangle36_5.Enabled = True
                                Exit Sub


                            End If

                        End If
                    End If
                Next

            Next

        Next

        ' Case 1 succeeded. Row 1 pairs the anchor's d value with chiffre1g. Row 2 pairs the right
        ' neighbour's g value with chiffre1d. Row 3 pairs the lower neighbour's h value with
        ' chiffre1b. Each row is written only if its flag is set.
        If trg1 = 1 Then


            ' A new window is created on every successful drop, and this handler keeps no
            ' reference to it after returning. Timer2 and valide are switched on at the same
            ' moment.
            Dim calcul As New calculseul

            calcul.Show()
            Timer2.Enabled = True

            valide.Text = "1"

            ' operation chooses the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, shown with the signs "+", "-", "x" and ":". With any other value, this
            ' handler writes nothing into row 1's fields.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. Example: chiffre2d = 4 and
                ' chiffre1g = 6 give 4 > 6 False, so the row reads 6 - 4. Equal values take the
                ' Else branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer. Rnd returns a value in
                ' [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2, each about half
                ' the time. This only decides which factor is written first.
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

                ' Division also puts the larger value first, so 6 and 3 read 6 : 3. This code does
                ' not check whether the quotient is whole.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a matching neighbour on the right was found. It uses the
            ' same ordering rules as row 1.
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
                    ' The same coin flip sets the factor order for row 2. It is drawn
                    ' independently of row 1's flip.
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


            ' Row 3 comes from the neighbour below. chiffre4h is paired with the piece's own
            ' chiffre1b, which is 3.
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
                    ' Row 3 gets its own coin flip for the factor order.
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


            ' A row with no neighbour shows "/" in both operands and in its answer box, and the
            ' answer box is disabled, so the player can only answer rows that exist.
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

            ' When only row 1 exists there is nothing to combine, so total is also blanked and
            ' disabled. Total stays usable whenever at least two rows are active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, both m labels of row 1 get nombrechiffre followed by "
            ' x". Rows 2 and 3 get the same text only when their neighbour was found.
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

        ' Case 2 runs only when case 1 found no anchor. Here the piece sits 30 px to the left of a
        ' placed anchor, so the tolerance window is centred on anchor.Left - 30 and the anchor is
        ' read through its g key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100, piece dropped at Left 165,
                                ' Top 108. The offsets are 165 - 170 = -5 and 8, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle36_5.Top - ctrl.Top <= 10 And triangle36_5.Top - ctrl.Top >= -10 And triangle36_5.Left - (ctrl.Left - 30) <= 10 And triangle36_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_5.Top = ctrl.Top
                                        triangle36_5.Left = ctrl.Left - 30
                                        triangle36_5.Enabled = False
                                        ' gauche records a snap into this left-hand position. It
                                        ' is not cleared at the start of this handler, so it keeps
                                        ' its value across later releases.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' With the anchor on the right, the side check looks for a placed piece exactly 30 px
            ' to the left, read through its d key with codes 3 or 4. chiffre3d will be paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' The downward check is the same as in case 1, but here it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle36_5.Top + 53 = ctrl3.Top And triangle36_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If


            ' The same overlap guard undoes the case 2 snap if a placed odd-suffixed piece already
            ' sits on that exact spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
                                    triangle36_5.Enabled = True
                                    triangle36_5.Top = triangle36_2.Top
                                    triangle36_5.Left = triangle36_2.Left
                                    triangle36_5.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next

                Next

            Next


            ' The case 2 window pairs values as follows. Row 1 pairs the anchor's g value
            ' chiffre2g with chiffre1d. Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
            ' Row 3 pairs chiffre4h with chiffre1b.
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
                    ' Example: chiffre2g = 8 and chiffre1d = 6 give 8 > 6 True, so row 1 reads 8 -
                    ' 6.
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

                    ' Division uses the same ordering, so 8 and 6 read 8 : 6.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"

                End If

                ' Row 2 exists only when a matching left neighbour set trd2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g

                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Example: chiffre3d = 2 and chiffre1g = 6 give 2 > 6 False, so row 2
                        ' reads 6 - 2.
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


                ' Row 3 is driven by trh2 and reuses chiffre4h from the downward check.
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

                ' Row 2 and row 3 are blanked exactly as in case 1, keyed on trd2 and trh2.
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

                ' The total is disabled only when both extra rows are missing.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If

                ' The m labels follow the same rule as in case 1, keyed on trd2 and trh2.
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


        ' Case 3 runs only when neither side case found an anchor. The piece sits 53 px above a
        ' placed piece with the same Left. The test Top - anchor.Top + 53 is centred on anchor.Top
        ' - 53. Example: anchor Top 300 and drop Top 250 give 3, so the piece snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle36_5.Top - ctrl.Top + 53 <= 10 And triangle36_5.Top - ctrl.Top + 53 >= -10 And triangle36_5.Left - ctrl.Left <= 10 And triangle36_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h edge accepts codes 1 or 4. Its value goes
                                    ' into chiffre2h and is paired with chiffre1b in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle36_5.Top = ctrl.Top - 53
                                        triangle36_5.Left = ctrl.Left
                                        triangle36_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_5.Top = triangle36_2.Top
                                        triangle36_5.Left = triangle36_2.Left
                                        ' A mismatch here also ends the handler before the counter
                                        ' or the window is reached.
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' After the snap, this looks for a placed piece exactly 30 px to the left at the same
            ' Top, read through its d key with codes 3 or 4. A match fills chiffre3d and sets
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_5.Left - 30 = ctrl2.Left And triangle36_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' A matching placed piece exactly 30 px to the right, read through its g key with
            ' codes 2 or 4, also sets trd3 and stores chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_5.Left + 30 = ctrl3.Left And triangle36_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle36_5.Top = triangle36_2.Top
                                            triangle36_5.Left = triangle36_2.Left
                                            triangle36_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If


            ' The overlap guard for case 3 undoes the snap if an odd-suffixed placed piece
            ' occupies the exact spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_5.Top = ctrl4.Top And triangle36_5.Left = ctrl4.Left And ctrl4.Name <> "triangle36_5" Then
                                    triangle36_5.Enabled = True
                                    triangle36_5.Top = triangle36_2.Top
                                    triangle36_5.Left = triangle36_2.Left
                                    triangle36_5.Enabled = True
                                    Exit Sub


                                End If

                            End If
                        End If
                    Next

                Next

            Next

            ' The case 3 window pairs chiffre2h with chiffre1b in row 1. Row 2 pairs chiffre3d
            ' with chiffre1g when trd3 is set.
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
                    ' Example: chiffre2h = 5 and chiffre1b = 3 give 5 > 3 True, so row 1 reads 5 -
                    ' 3.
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


                ' Row 3 in this case is keyed on trh3, which this handler sets to 0 at the start.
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

                ' Blanking is keyed on trd3 and trh3, in the same way as the other cases.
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

                ' The m labels follow the same rule as before, keyed on trd3 and trh3.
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

        ' At most one of trg1, trg2 and trg3 can be 1, because each later case needs the earlier
        ' ones to be 0. Every rejection leaves through Exit Sub before this point, so only kept
        ' placements raise compteurtriangle, which persists across calls.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in any case, so the piece returns to triangle36_2's location. The
        ' piece was never disabled on this path, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_5.Top = triangle36_2.Top
            triangle36_5.Left = triangle36_2.Left

        End If

    End Sub
End Class
