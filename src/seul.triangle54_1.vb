' Handles the release of the piece triangle54_1 on Panel1 by trying to snap it beside an already
' placed piece, checking the edges that touch, and opening a calculseul window with the arithmetic
' pairs those contacts give. It tries three placements in turn: to the right of a placed piece, to
' its left, then just above it. Each later try runs only while the trg1, trg2 and trg3 flags show
' that the earlier tries found nothing. For every candidate it writes a key into couleur1 or
' chiffre, calls couleur_triangle or chiffrage, then reads the answer back from the shared fields
' couleur, chiffred, chiffreg or chiffreh, so each call must come right after its key is set. A
' snapped piece that overlaps another or meets an unsuitable edge goes back to triangle54_2's
' position; a kept placement increments compteurtriangle and fills the window according to the
' shared operation value.
Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every intermediate result of this handler lives in form-level fields shared with
    ''' couleur_triangle and chiffrage, not in locals, so the handler depends on the resets below to
    ''' forget the previous release before any search runs.
    ''' </summary>
    Private Sub triangle54_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_1.MouseUpEvent
        ' In the button codes of this control, 2 is the right button and 1 the left. A right click
        ' hides this piece and brings triangle54_2 to the front. The rest of the handler does not
        ' run after a right release.
        If e.button = 2 Then
            triangle54_1.Visible = False
            triangle54_2.Visible = True
            triangle54_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any other code besides 1 or 2
        ' still runs the placement logic below but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If



        ' The placement flags are reset on every release because they are form fields; without
        ' this, flags left over from an earlier placement would skip the left and above searches
        ' or open a calculation window for a piece that was not placed.
        trg1 = 0

        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three values are fixed here: chiffre1g is 2, chiffre1d is 3 and
        ' chiffre1b is 9. Each pair shown later joins one of them with a value read from a
        ' neighbour.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 9


        'triangle g1 quand c'est seul
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' A disabled piece counts as already placed, since this handler itself
                        ' disables triangle54_1 when it snaps. Only pieces whose Top is above
                        ' socle1.Top minus the height of triangle1_1 are candidates.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from position 9 drops the eight letters of "triangle" and
                            ' returns the rest of the name, because 12 characters is more than any
                            ' suffix here. For example, "triangle12_4" becomes "12_4", so couleur1
                            ' becomes "coul12_4d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle reads the key in couleur1 and leaves its answer in
                            ' couleur, which the next test uses, so nothing may change couleur1
                            ' between these two lines.
                            couleur_triangle()
                            ' Snaps when the piece is within 10 pixels, in both directions, of the
                            ' spot 30 pixels right of the placed piece. For example, with ctrl at
                            ' Top 100, Left 200 and the piece at Top 107, Left 238, the
                            ' differences are 7 and 238 - 230 = 8, so it snaps to Top 100, Left
                            ' 230.
                            If (triangle54_1.Top - ctrl.Top <= 10 And triangle54_1.Top - ctrl.Top >= -10 And triangle54_1.Left - (ctrl.Left + 30) <= 10 And triangle54_1.Left - (ctrl.Left + 30) >= -10) Then

                                ' Against a neighbour's "d" edge, codes 1 to 4 are accepted; any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the key in chiffre and leaves the matching
                                    ' value in chiffred, which is copied at once because later
                                    ' calls overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact offset, not left where it
                                    ' was dropped, because the following neighbour and overlap
                                    ' searches compare positions with strict equality.
                                    triangle54_1.Top = ctrl.Top
                                    triangle54_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the state
                                    ' every search in this handler treats as a fixed piece.
                                    triangle54_1.Enabled = False
                                    ' The loops do not stop at the first match, so if two placed
                                    ' pieces were both within range, the values and position from
                                    ' the last one scanned would be the ones kept.
                                    trg1 = 1

                                Else
                                    ' An unsuitable edge sends the piece back to triangle54_2's
                                    ' position and leaves before any calculation window opens or
                                    ' the counter changes.
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'found triangle d1 quand c'est seul
        If trg1 = 1 Then
            ' This search runs only after a snap, so it can use exact positions: a neighbour must
            ' sit exactly 30 pixels right of the snapped piece at the same Top.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then
                                ' The neighbour on the right touches the snapped piece with its
                                ' "g" edge, so the "g" key is looked up.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' For example, with the piece snapped to Left 230, Top 100, only a
                                ' placed piece at exactly Left 260, Top 100 matches; one pixel off
                                ' is ignored.
                                If triangle54_1.Left + 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then

                                    ' A "g" edge is accepted only with code 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled by the snap, so a rejection must
                                        ' re-enable it as well as move it back to triangle54_2;
                                        ' leaving early also skips the window and the counter.
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        'found triangle le haut du t2 quand c'est seul
        If trg1 = 1 Then
            ' The neighbour for the third pair must be exactly 53 pixels lower at the same Left,
            ' so with the piece at Top 100, Left 230 it must be at Top 153, Left 230; its "h" key
            ' is used.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle54_1.Top + 53 = ctrl3.Top And triangle54_1.Left = ctrl3.Left Then

                                    ' An "h" edge is accepted only with code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' The value lands in chiffre4h, the same field that the
                                        ' left and above branches use for their third pair.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If


        'remmettre en position si aucun triangle est trouvé
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' If the snapped position equals that of another disabled piece
                            ' exactly, the drop is undone; the name test keeps the piece from
                            ' matching itself, since it is now disabled too.
                            If (triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1") = True Then
                                ' Enabled is set back to True so that the piece can be dragged
                                ' again after being returned.
                                triangle54_1.Enabled = True
                                triangle54_1.Top = triangle54_2.Top
                                triangle54_1.Left = triangle54_2.Left
                                triangle54_1.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' The window opens only when the right-hand snap was kept. Every rejection path above has
        ' already left the handler, so reaching here means all found edges were acceptable.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is started and valide is set to "1" as soon as the window opens, before its
            ' fields are filled and whichever pairs follow.
            Timer2.Enabled = True
            valide.Text = "1"

            ' The shared operation value picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and
            ' 4 gives ":"; any other value leaves the first pair and its sign unset.
            If operation = 1 Then


                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger value is put first. For example, chiffre2d 5 and
                ' chiffre1g 2 show "5 - 2", while chiffre2d 1 shows "2 - 1"; with equal values the
                ' Else branch is used, which shows the same numbers.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"



            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies from
                ' 1 up to 3 and Int gives 1 or 2. This picks at random which factor is shown
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)


                If mul = 1 Then

                    calcul.chiffre1.Text = (chiffre2d)
                    calcul.chiffre2.Text = (chiffre1g)
                Else
                    calcul.chiffre1.Text = (chiffre1g)
                    calcul.chiffre2.Text = (chiffre2d)

                End If
                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never the smaller value.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If


            ' The second pair is filled only when a right-hand neighbour was found; here it joins
            ' that neighbour's chiffre3g with the piece's own chiffre1d.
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

                        calcul.chiffre3.Text = (chiffre3g)
                        calcul.chiffre4.Text = (chiffre1d)
                    Else
                        calcul.chiffre3.Text = (chiffre1d)
                        calcul.chiffre4.Text = (chiffre3g)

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
            ' The third pair joins the lower neighbour's chiffre4h with the piece's own chiffre1b
            ' and follows the same ordering rules as the first pair.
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

                        calcul.chiffre5.Text = (chiffre4h)
                        calcul.chiffre6.Text = (chiffre1b)
                    Else
                        calcul.chiffre5.Text = (chiffre1b)
                        calcul.chiffre6.Text = (chiffre4h)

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

            ' A missing pair is shown as "/" and its result field is disabled, so only pairs that
            ' really touch can be answered.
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
            ' The total is disabled only when both extra pairs are missing, that is when the
            ' window holds a single calculation; with at least one extra pair it stays enabled.
            If (trd1 = 0 And trh1 = 0) = True Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x".
            ' m1 and m2 are always set, and m3 to m6 only for pairs that exist.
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

        'd1 quand gauche est déja utilisés
        If trg1 = 0 Then
            ' This left-hand try runs only when the right-hand snap found nothing, and it reuses
            ' the same loop variables and name scheme.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The piece will sit to the left of the found piece, so the found
                                ' piece's "g" edge is the one looked up.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels left of the placed piece, within 10
                                ' pixels each way. For example, with ctrl at Left 200, Top 100 and
                                ' the piece at Left 165, Top 96, the differences are 165 - 170 =
                                ' -5 and -4, so it snaps to Left 170, Top 100.
                                If triangle54_1.Top - ctrl.Top <= 10 And triangle54_1.Top - ctrl.Top >= -10 And triangle54_1.Left - (ctrl.Left - 30) <= 10 And triangle54_1.Left - (ctrl.Left - 30) >= -10 Then

                                    ' As with any "g" edge, only codes 3 and 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_1.Top = ctrl.Top
                                        ' Exact placement 30 pixels left is what the following
                                        ' equality searches rely on.
                                        triangle54_1.Left = ctrl.Left - 30
                                        triangle54_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A rejected snap returns the piece to triangle54_2's
                                        ' position before anything is shown or counted.
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'trouver le t2 d du d1
            If trg2 = 1 Then
                ' The second neighbour for this branch must be exactly 30 pixels further left at
                ' the same Top, and its "d" edge is checked.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle54_1.Left - 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then

                                        ' A "d" edge accepts codes 1 to 4, the same rule as in the
                                        ' right-hand try.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' After a snap the piece is disabled, so this
                                            ' rejection re-enables it while sending it back.
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'allumer le t3 qui correspond au d1 déja fait
            If trg2 = 1 Then
                ' The check for the lower neighbour is identical to the right-hand branch: exactly
                ' 53 pixels lower at the same Left, with code 1 or 4 on its "h" edge.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle54_1.Top + 53 = ctrl3.Top And triangle54_1.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            'màj si pas trouvé de triangle
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1") = True Then
                                    triangle54_1.Enabled = True
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            'démarrer le calcul si g1 et d1 sont trouvés
            If trg2 = 1 Then
                ' This window is built like the right-hand one, but the first pair joins the found
                ' piece's chiffre2g with the piece's chiffre1d, because the touching edges are
                ' swapped.
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For example, chiffre2g 7 and chiffre1d 3 show "7 - 3"; chiffre2g 2 shows "3
                    ' - 2".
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

                        calcul.chiffre1.Text = (chiffre2g)
                        calcul.chiffre2.Text = (chiffre1d)
                    Else
                        calcul.chiffre1.Text = (chiffre1d)
                        calcul.chiffre2.Text = (chiffre2g)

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

                ' The second pair here joins chiffre3d from the piece further left with the
                ' piece's own chiffre1g.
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

                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)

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

                ' The third pair again uses chiffre4h and chiffre1b, filled by the search for the
                ' lower neighbour in this branch.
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

                            calcul.chiffre5.Text = (chiffre4h)
                            calcul.chiffre6.Text = (chiffre1b)
                        Else
                            calcul.chiffre5.Text = (chiffre1b)
                            calcul.chiffre6.Text = (chiffre4h)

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

                ' The "/" placeholders and disabled fields follow the same rules as in the
                ' right-hand branch, driven by trd2 and trh2.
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
                If (trd2 = 0 And trh2 = 0) = True Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Operand labels for the multiple mode are set only for pairs that exist in this
                ' branch.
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

        'h1 quand les autres sont déja utilisés
        If trg1 = 0 And trg2 = 0 Then
            ' This try runs only when neither a right-hand nor a left-hand snap was made; it
            ' places the piece just above a placed piece and uses that piece's "h" edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' The piece's target Top is 53 pixels above ctrl.Top, within 10
                                ' pixels, at the same Left. For example, with ctrl at Top 200,
                                ' Left 300 and the piece at Top 150, Left 305, the differences are
                                ' 150 - 200 + 53 = 3 and 5, so it snaps to Top 147, Left 300.
                                If triangle54_1.Top - ctrl.Top + 53 <= 10 And triangle54_1.Top - ctrl.Top + 53 >= -10 And triangle54_1.Left - ctrl.Left <= 10 And triangle54_1.Left - ctrl.Left >= -10 Then

                                    ' An "h" edge is accepted only with code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placing the piece exactly 53 pixels above is what makes
                                        ' the later overlap check by equality meaningful.
                                        triangle54_1.Top = ctrl.Top - 53
                                        triangle54_1.Left = ctrl.Left
                                        triangle54_1.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'trouver le t2 d du h1
            If trg3 = 1 Then
                ' Looks for a neighbour exactly 30 pixels left at the same Top and checks its "d"
                ' edge, as in the left-hand branch.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle54_1.Left - 30 = ctrl2.Left And triangle54_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            'trouver le t2 g du h1
            If trg3 = 1 Then
                ' Looks for a neighbour exactly 30 pixels right at the same Top and checks its "g"
                ' edge; this search also sets trd3, so the second pair shows when either side
                ' neighbour is found.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle54_1.Left + 30 = ctrl3.Left And triangle54_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            'remmettre en position si aucun triangle est trouvé
            For h = 1 To 61
                ' The final overlap check for this branch: an exact clash with another disabled
                ' odd-suffixed piece undoes the snap and leaves.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If (triangle54_1.Top = ctrl4.Top And triangle54_1.Left = ctrl4.Left And ctrl4.Name <> "triangle54_1") = True Then
                                    triangle54_1.Enabled = True
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            'démarrer le calcul si g1 et d1 sont trouvés
            If trg3 = 1 Then
                ' In this window the first pair joins the placed piece's chiffre2h with the
                ' piece's own chiffre1b.
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then


                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For example, chiffre2h 12 and chiffre1b 9 show "12 - 9"; chiffre2h 4 shows
                    ' "9 - 4".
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

                        calcul.chiffre1.Text = (chiffre2h)
                        calcul.chiffre2.Text = (chiffre1b)
                    Else
                        calcul.chiffre1.Text = (chiffre1b)
                        calcul.chiffre2.Text = (chiffre2h)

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


                ' The second pair reads chiffre3d and chiffre1g with the same sign and ordering
                ' rules as the first.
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

                            calcul.chiffre3.Text = (chiffre3d)
                            calcul.chiffre4.Text = (chiffre1g)
                        Else
                            calcul.chiffre3.Text = (chiffre1g)
                            calcul.chiffre4.Text = (chiffre3d)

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
                ' The third pair reuses chiffre4h and chiffre1b and is filled only when trh3 is 1.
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

                            calcul.chiffre5.Text = (chiffre4h)
                            calcul.chiffre6.Text = (chiffre1b)
                        Else
                            calcul.chiffre5.Text = (chiffre1b)
                            calcul.chiffre6.Text = (chiffre4h)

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
                ' Missing pairs again get "/" placeholders and disabled result fields, with the
                ' total disabled only when both are missing.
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
                If (trd3 = 0 And trh3 = 0) = True Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The multiple-mode labels follow the same pattern as the other branches, using
                ' trd3 and trh3.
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

        ' Each try runs only when the ones before it failed, so at most one of the three flags is
        ' 1 and a release adds at most one to the counter. For example, a counter at 4 becomes 5
        ' after a kept snap and compteur shows 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no snap was made at all, the piece returns to triangle54_2's position. Rejected
        ' snaps never reach here, because they already returned the piece and left the handler.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) = True Then
            triangle54_1.Top = triangle54_2.Top
            triangle54_1.Left = triangle54_2.Left
        End If

    End Sub


End Class
