' Handles the mouse release on triangle28_1, a piece the player drops beside pieces already fixed
' in Panel1. A right click swaps it for triangle28_2. Any other release tries three placements in
' order: to the right of a placed piece, to its left, then above it. Each is accepted only within
' 10 pixels of the exact spot and only when the touching edge's colour code is allowed, after
' which neighbours at exact 30 and 53 pixel offsets are checked. Placement is marked by Enabled =
' False, and each colour or number lookup needs its name field set just before the call. Success
' opens a calculseul form and bumps the counter; any rejection sends the piece back to
' triangle28_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

#Region "triangle28_1"
    ''' <summary>
    ''' Runs on every button release over the piece. Only button 2 is handled apart, so a left
    ''' release and any other button both fall through to the placement logic below.
    ''' </summary>
    Private Sub triangle28_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_1.MouseUpEvent
        ' Right button shows triangle28_2 in place of this piece. The handler leaves here, so the
        ' snapping checks below do not run for triangle28_1 while it is hidden.
        If e.button = 2 Then
            triangle28_1.Visible = False
            triangle28_2.Visible = True
            triangle28_2.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; the placement checks below still run for any
        ' other button except 2.
        If e.button = 1 Then _mouseDown = False

        ' The nine tr flags are form-level fields that keep their values between events, so they
        ' are cleared on every release. Each group of three belongs to one placement mode and
        ' records whether the first contact and the neighbour checks that follow it were accepted;
        ' the later code reads these flags to choose which form rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's own edges. chiffre1g is paired with a neighbour touching
        ' its left side, chiffre1d with one on its right, and chiffre1b with the piece below it;
        ' the neighbour's half of each pair comes from chiffrage.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1b = 8
        ' Builds every name from triangle1_2 to triangle61_6 with an even suffix, 183 names in
        ' all. Pieces ending in 1, 3 or 5 are never snapping targets here, which also keeps
        ' triangle28_1 out of its own scan. Each name triggers a full pass over Panel1.Controls,
        ' so the work grows with 183 times the number of controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count, since disabling is how a placed piece is
                        ' marked, as this handler does when it snaps. The candidate's Top must
                        ' also be more than one triangle1_1 height above socle1's Top, so pieces
                        ' at or below that level are never snapping targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest of the name, so triangle12_4 gives coul12_4d.
                            ' couleur_triangle runs right after and couleur is tested next, so
                            ' these lines must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels both ways of the spot 30 pixels
                            ' right of the candidate. With the candidate at Left 100, Top 200 and
                            ' this piece at Left 135, Top 195, the offsets are 5 and -5, so the
                            ' piece snaps to Left 130, Top 200.
                            If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And triangle28_1.Left - (ctrl.Left + 30) <= 10 And triangle28_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 are accepted on this contact. Any
                                ' other code at a matching spot sends the piece home and ends the
                                ' handler at once, even if a later candidate would have matched,
                                ' so no form opens and the counter is not touched.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is given the same name that was built for the
                                    ' colour lookup; the value then read from chiffred becomes the
                                    ' neighbour's operand in row one of the form.
                                    chiffre2d = chiffred
                                    triangle28_1.Top = ctrl.Top
                                    triangle28_1.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The scan keeps going
                                    ' after the snap, so any later candidate is compared against
                                    ' the snapped position rather than the drop point.
                                    triangle28_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle28_2's coordinates serve as the home position for
                                    ' every rejection in this handler.
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the first contact made, looks for a placed piece exactly 30 pixels to the right at
        ' the same Top. Exact equality is enough because snapped pieces sit on exact offsets. Its
        ' edge is read with suffix g and must have code 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Both coordinates must match exactly; no tolerance applies to
                                ' neighbours found after the first contact.
                                If triangle28_1.Left + 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        ' The piece was disabled at the snap, so this rejection
                                        ' re-enables it as well as moving it home; otherwise it
                                        ' would stay marked as placed.
                                        triangle28_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Same idea for the piece directly below: Top exactly 53 pixels lower at the same Left,
        ' edge suffix h, codes 1 or 4 accepted. Its number is kept in chiffre4h for row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        triangle28_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Rejects a drop that lands exactly on a placed piece with suffix 1, 3 or 5. This check
        ' runs whether or not a snap happened, and a match sends the piece home before any form is
        ' opened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle28_1 itself, which after a snap is
                            ' disabled and at its own position and would otherwise always match.
                            If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                triangle28_1.Enabled = True
                                triangle28_1.Top = triangle28_2.Top
                                triangle28_1.Left = triangle28_2.Left
                                triangle28_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '-----------------------------téléportation------------------------------------------------
        If trg1 = 1 Then

            ' A new calculseul form opens for each accepted placement. Show does not wait for it
            ' to close, so its fields are filled after it appears and the handler carries on to
            ' the counter update.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign for row one, which pairs the neighbour's number with
            ' chiffre1g. Code 1 adds in a fixed order, 2 and 4 put the operand that compares
            ' greater first, and 3 multiplies in a random order.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Puts the greater operand first: with chiffre2d = 3 and chiffre1g = 7 the row
                ' reads 7 - 3, so the shown difference is not negative.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2 with about equal chance; Randomize just before
                ' reseeds the generator from the system timer.
                mul = Int(2 * Rnd() + 1)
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
                ' Division uses the same ordering as subtraction, so the greater operand is the
                ' dividend.
                calcul.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour was accepted; it pairs that
            ' neighbour's chiffre3g with chiffre1d under the same sign rules.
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
                    mul = Int(2 * Rnd() + 1)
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


            ' Row three is filled only when the lower neighbour was accepted; it pairs chiffre4h
            ' with chiffre1b.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A row with no accepted neighbour shows / in both operands and in its result, and the
            ' result box is disabled so nothing can be typed there.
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
            ' The total box is disabled only when row one is the sole filled row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". Rows shown as / keep their labels as they were.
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



        ' Left-side attempt, tried only when no right-side contact was made. The target spot is 30
        ' pixels left of a placed piece, so that piece's edge is read with suffix g and codes 3 or
        ' 4 are accepted.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel tolerance as the first mode, measured to ctrl.Left
                                ' - 30: a candidate at Left 100, Top 200 accepts a drop at Left
                                ' 62, Top 208 and snaps it to Left 70, Top 200.
                                If triangle28_1.Top - ctrl.Top <= 10 And triangle28_1.Top - ctrl.Top >= -10 And triangle28_1.Left - (ctrl.Left - 30) <= 10 And triangle28_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_1.Top = ctrl.Top
                                        triangle28_1.Left = ctrl.Left - 30
                                        triangle28_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is not cleared at
                                        ' the start of this handler.
                                        gauche = 1
                                    Else
                                        ' A mismatched edge on a nearby piece sends the piece home
                                        ' and ends the handler at once, skipping the form and the
                                        ' counter.
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The far side of this placement is on the left: a placed piece exactly 30 pixels left
            ' at the same Top, edge suffix d and codes 2 or 4, gives chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            ' Re-enabled because the snap above disabled it.
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Lower neighbour check identical to the first mode; it writes the same chiffre4h
            ' field but raises this mode's own flag, trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle28_1.Top + 53 = ctrl3.Top And triangle28_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check repeated for this mode, with the same exclusion of triangle28_1 by
            ' name and the same early return home.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                    triangle28_1.Enabled = True
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------------------------téléportation------------------------------------------------
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()

                ' Operands mirror the first mode: row one pairs chiffre2g with chiffre1d because
                ' the contact is on this piece's right edge.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Same greater-first ordering as the first mode, applied to chiffre2g and
                    ' chiffre1d.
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
                    mul = Int(2 * Rnd() + 1)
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

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g, since that
                ' neighbour touches this piece's left side.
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
                        mul = Int(2 * Rnd() + 1)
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


                ' Row three is built exactly as in the first mode, from chiffre4h and chiffre1b,
                ' but is keyed on trh2.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Placeholder and disabling rules mirror the first mode, keyed on this mode's
                ' flags trd2 and trh2.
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
                ' Multiplier labels follow the same rule as the first mode, limited to the rows
                ' this mode filled.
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
        ' Vertical attempt, reached only when neither side contact was made. The piece must sit
        ' about 53 pixels above a placed piece, whose edge is read with suffix h and must have
        ' code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The first test keeps Top - ctrl.Top + 53 within 10 either way,
                                ' so with ctrl.Top = 300 any Top from 237 to 257 is accepted and
                                ' the piece snaps to 247, directly above at the same Left.
                                If triangle28_1.Top - ctrl.Top + 53 <= 10 And triangle28_1.Top - ctrl.Top + 53 >= -10 And (triangle28_1.Left - ctrl.Left) <= 10 And triangle28_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle28_1.Top = ctrl.Top - 53
                                        triangle28_1.Left = ctrl.Left
                                        triangle28_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle28_1.Top = triangle28_2.Top
                                        triangle28_1.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbour on the left, exactly 30 pixels away at the same Top, suffix d with
            ' codes 2 or 4; it sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_1.Left - 30 = ctrl2.Left And triangle28_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Side neighbour on the right, suffix g with codes 3 or 4; it writes chiffre3g but
            ' raises the same trd3 flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle28_1.Left + 30 = ctrl3.Left And triangle28_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle28_1.Top = triangle28_2.Top
                                            triangle28_1.Left = triangle28_2.Left
                                            triangle28_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check for the vertical mode, again excluding triangle28_1 by name and
            ' sending the piece home on an exact match.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_1.Top = ctrl4.Top And triangle28_1.Left = ctrl4.Left And ctrl4.Name <> "triangle28_1" Then
                                    triangle28_1.Enabled = True
                                    triangle28_1.Top = triangle28_2.Top
                                    triangle28_1.Left = triangle28_2.Left
                                    triangle28_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------------------------téléportation------------------------------------------------
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                ' Row one pairs chiffre2h with chiffre1b, since the contact is along this piece's
                ' lower edge.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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


                ' Row two is built from chiffre3d and chiffre1g whenever trd3 is 1, whichever side
                ' check raised it.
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Placeholders and disabled boxes follow the same rules as the other modes, keyed
                ' on trd3 and trh3.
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
                ' Multiplier labels for the vertical mode, applied only to rows whose flags are
                ' set.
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

        ' compteurtriangle goes up by one per accepted placement, whichever mode made it, and is
        ' shown in compteur. Rejections that left through Exit Sub never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No mode made contact, so the piece returns to triangle28_2's coordinates; nothing in
        ' this path disabled it, so Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_1.Top = triangle28_2.Top
            triangle28_1.Left = triangle28_2.Left
        End If
    End Sub
#End Region

End Class
