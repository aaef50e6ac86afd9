' Handles the release of the draggable piece triangle9_3 on Panel1. A right release swaps it for
' triangle9_4. Any other release tries to snap it beside a piece already placed, then opens a new
' calculseul form listing the number pairs to work out. Three anchor placements are tried in
' order, each only when the earlier ones found nothing: an anchor 30 px to the left, one 30 px to
' the right, then one 53 px below. Each successful snap is followed by exact-position searches for
' more neighbours, an overlap refusal and the form filling. Every search depends on
' couleur_triangle and chiffrage reading the key strings built here, and any colour mismatch or
' overlap sends the piece back to triangle9_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Only e.button is read from the event arguments. Position comes from the control's own Top
    ''' and Left after the drag.
    ''' </summary>
    Private Sub triangle9_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_3.MouseUpEvent
        ' In the ActiveX button codes, 2 is the right button and 1 is the left button. The rest of
        ' the handler does not run after a right release.
        If e.button = 2 Then
            ' The swap hides this piece and shows triangle9_4 in front of the other panel
            ' controls. No placement, counting or form follows.
            triangle9_3.Visible = False
            triangle9_4.Visible = True
            triangle9_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears _mouseDown. Any other button code except 2 still runs
            ' every placement check below.
            _mouseDown = False
        End If
        ' These flags are not declared here, so they keep their values between events. They are
        ' reset on every release so that a match from an earlier drop cannot fill this drop's
        ' form. trg1, trg2 and trg3 mark which anchor placement succeeded; the d and h flags with
        ' the same digit mark the extra neighbours found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The fixed 5, 4 and 9 are this piece's own numbers. chiffre1g is always paired with a
        ' neighbour on the left, chiffre1d with one on the right, and chiffre1b with one below.
        ' They are reassigned here, before any pairing reads them.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 9
        ' First anchor search. It walks every name from triangle1_2 to triangle61_6 with an even
        ' second index (2, 4 or 6) and finds the Panel1 control of that name by a full scan. That
        ' is 183 names times the panel's control count. Only placed pieces (Enabled False) whose
        ' Top is above socle1.Top minus one triangle height are considered.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                ' Names with no matching control simply produce no loop hits, so gaps in the
                ' numbering are harmless.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives the key coul12_4d. couleur is read right after
                            ' couleur_triangle runs with this key in couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is 10 px in both axes around the spot 30 px right of
                            ' the candidate, at the same Top. Example: a candidate at Left 100,
                            ' Top 200 gives a target Left of 130. A drop at Left 125, Top 205
                            ' differs by -5 and 5 and snaps; a drop at Left 141 differs by 11 and
                            ' is ignored.
                            If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left + 30) <= 10 And triangle9_3.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 accepts this side. Any other value sends the
                                ' piece home and ends the handler before a form opens or the
                                ' counter moves.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage gets the same key through chiffre, and chiffred is
                                    ' read immediately afterward. That is the candidate's number
                                    ' for the side touching this piece.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later passes
                                    ' use = rather than a window. The scan is not stopped, so any
                                    ' later candidate is compared against this new position.
                                    triangle9_3.Top = ctrl.Top
                                    triangle9_3.Left = ctrl.Left + 30
                                    ' Enabled False is the placed state that every scan in this
                                    ' handler looks for in other pieces.
                                    triangle9_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-neighbour pass for the left anchor. It looks for a placed even-indexed piece
        ' exactly 30 px to the right at the same Top, with no height limit. It uses that piece's
        ' g-suffixed key and accepts couleur 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The exact test only works because the snap above set Top and
                                ' Left to whole offsets of the anchor.
                                If triangle9_3.Left + 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the snap. The piece goes home and
                                        ' is re-enabled so it can be dragged again, and no form
                                        ' opens even though trg1 was set.
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Below-neighbour pass. It looks for a placed piece exactly 53 px lower with the same
        ' Left, using its h-suffixed key, and accepts couleur 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle9_3.Top + 53 = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is written by the below-neighbour pass of
                                        ' whichever placement runs, and all three forms read it
                                        ' for row three.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        triangle9_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap refusal, run whether or not an anchor was found. Odd-indexed pieces (second
        ' index 1, 3 or 5) are never anchors, but a placed one sitting at exactly this piece's
        ' coordinates rejects the drop.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle9_3 from matching itself. It is
                            ' odd-indexed and may have just been disabled by a snap.
                            If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                ' Re-enabling undoes the Enabled False set by a snap, so the
                                ' returned piece can be picked up again.
                                triangle9_3.Enabled = True
                                triangle9_3.Top = triangle9_2.Top
                                triangle9_3.Left = triangle9_2.Left
                                triangle9_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Form for the left anchor. A new calculseul is shown for each accepted drop. Row one
        ' always pairs the anchor's chiffre2d with this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign and the order. 1 keeps the anchor's number first; 2 and 4
            ' put the larger number first; 3 chooses at random. Any other value leaves the row's
            ' numbers and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: with chiffre2d 3 and chiffre1g 5 this shows 5 - 3. Equal values take
                ' the Else branch, which displays the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Int(2 * Rnd() + 1) yields only 1 or 2 because
                ' Rnd returns at least 0 and less than 1. A 1 puts the anchor's number first.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row two is filled only when the right neighbour was accepted. Its chiffre3g is
            ' paired with chiffre1d under the same operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' As in row one, the larger value goes first for subtraction and division.
                    ' Ties fall to the Else order.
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

            ' Row three pairs the below neighbour's chiffre4h with chiffre1b when trh1 is set.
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

            ' A row with no neighbour shows / in its numbers and result. Its result box is
            ' disabled, so it cannot take input.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            ' The same treatment applies to row three when nothing was found below.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' With only row one filled, the total box is also set to / and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the two multiplier labels of each filled row get
            ' nombrechiffre followed by " x"; for example 3 gives "3 x". Labels of unfilled rows
            ' are left as the form made them.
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

        ' Second anchor placement, tried only when no left anchor was accepted. The candidate must
        ' be a placed, high-enough even-indexed piece whose g-suffixed key gives couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target is 30 px left of the candidate. Example: a
                                ' candidate at Left 100 gives a target of 70, so a drop at Left 62
                                ' differs by -8 and snaps to 70.
                                If triangle9_3.Top - ctrl.Top <= 10 And triangle9_3.Top - ctrl.Top >= -10 And triangle9_3.Left - (ctrl.Left - 30) <= 10 And triangle9_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg is read right after chiffrage runs with the
                                        ' g-suffixed key, giving the anchor's number for row one.
                                        chiffre2g = chiffreg
                                        triangle9_3.Top = ctrl.Top
                                        triangle9_3.Left = ctrl.Left - 30
                                        triangle9_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left-neighbour pass for this placement. A placed piece exactly 30 px to the left
            ' whose d-suffixed key gives couleur 1 or 4 supplies chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_3.Left - 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap and re-enables the piece,
                                            ' so no form opens for this drop.
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-neighbour pass works as it does for the left anchor, writing chiffre4h and
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle9_3.Top + 53 = ctrl3.Top And triangle9_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap refusal is repeated because this placement may have moved the piece onto
            ' an odd-indexed piece.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    triangle9_3.Enabled = True
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the right anchor. Row one pairs chiffre2g with chiffre1d, row two pairs the
            ' left neighbour's chiffre3d with chiffre1g, and row three pairs chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger of the anchor's number and chiffre1d is shown
                    ' first. Example: chiffre2g 7 against 4 gives 7 - 4.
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
                        ' Same random ordering as the other multiplication rows; 1 puts the
                        ' neighbour's chiffre3d first.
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

                ' Unfilled rows are blanked with / and disabled, exactly as in the first form.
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

                ' The multiplier labels follow trd2 and trh2 here, so only rows filled by this
                ' placement get them.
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

        ' Third anchor placement, tried only when neither side anchor was accepted. The piece is
        ' placed above a candidate whose h-suffixed key gives couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The +53 moves the target 53 px above the candidate. Example: a
                                ' candidate at Top 300, Left 100 and a drop at Top 250, Left 104
                                ' give 250 - 300 + 53 = 3 and an offset of 4, both within 10. The
                                ' piece snaps to Top 247, Left 100.
                                If triangle9_3.Top - ctrl.Top + 53 <= 10 And triangle9_3.Top - ctrl.Top + 53 >= -10 And triangle9_3.Left - ctrl.Left <= 10 And triangle9_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The exact 53 px offset matches the one the
                                        ' below-neighbour passes test with =.
                                        triangle9_3.Top = ctrl.Top - 53
                                        triangle9_3.Left = ctrl.Left
                                        triangle9_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_3.Top = triangle9_2.Top
                                        triangle9_3.Left = triangle9_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Side neighbours for this placement: first a piece exactly 30 px to the left with
            ' couleur 1 or 4, then one exactly 30 px to the right with couleur 2 or 4. Both passes
            ' set trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_3.Left - 30 = ctrl2.Left And triangle9_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right-side test matches the left anchor's
                                    ' right-neighbour pass: the same Top, and Left exactly 30 px
                                    ' greater.
                                    If triangle9_3.Left + 30 = ctrl3.Left And triangle9_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle9_3.Top = triangle9_2.Top
                                            triangle9_3.Left = triangle9_2.Left
                                            triangle9_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap refusal for the placement above a candidate. The piece returns home and is
            ' re-enabled if it sits on a placed odd-indexed piece.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_3.Top = ctrl4.Top And triangle9_3.Left = ctrl4.Left And ctrl4.Name <> "triangle9_3" Then
                                    triangle9_3.Enabled = True
                                    triangle9_3.Top = triangle9_2.Top
                                    triangle9_3.Left = triangle9_2.Left
                                    triangle9_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the anchor below. Row one pairs chiffre2h with chiffre1b. When trd3 is set,
            ' row two shows chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger of chiffre2h and chiffre1b goes first for subtraction and
                    ' division. Example: 2 against 9 shows 9 - 2.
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

                ' Unfilled rows of this form are blanked and disabled, and the total is disabled
                ' when both extra rows are empty.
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

                ' Multiplier labels are added only to rows whose flag is set for this placement.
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

        ' compteurtriangle counts accepted drops and is shown in compteur. Every refusal above
        ' exits early, so a refused drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor at all, the piece returns to triangle9_2's position. Enabled is not
        ' changed here, and no form opens.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_3.Top = triangle9_2.Top
            triangle9_3.Left = triangle9_2.Left
        End If
    End Sub

End Class
