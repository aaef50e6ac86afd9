' Handles the release of the draggable piece triangle15_3 on Panel1. A right click swaps it for
' triangle15_4; any other release tries to snap it next to a piece already placed. Three
' placements are tried in order: to the right of an anchor, to its left, then above it. Each is
' accepted only if the touching edge codes match, and neighbours on the other sides and below are
' then checked the same way. Any mismatch, or a placed piece at the exact same spot, sends the
' piece back to triangle15_2's position and leaves the handler. A successful snap opens a
' calculseul form with one operation per touching edge pair, chosen by operation, and increments
' the placed-piece counter.
Imports System.Runtime.InteropServices.Marshal

Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle15_3. The outcome depends only on where
    ''' the piece sits now and which Panel1 pieces are disabled. Disabled is the "placed" marker in
    ''' every search here, and a successful snap disables triangle15_3 itself.
    ''' </summary>
    Private Sub triangle15_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_3.MouseUpEvent

        ' Button 2 (right) swaps this piece for triangle15_4 and brings that one forward. The
        ' handler leaves here, so the drop checks below do not run for triangle15_3.
        If e.button = 2 Then
            triangle15_3.Visible = False
            triangle15_4.Visible = True
            triangle15_4.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears the drag flag. A release with any other button except 2
        ' still runs every drop check below but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which of the three first-stage placements succeeded. trd* and
        ' trh* record whether a side neighbour and a neighbour below were also matched for that
        ' placement. These flags are not local to this handler, so they are cleared here;
        ' otherwise a 1 left by an earlier drop would steer the tests and the form filling below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own edge numbers. chiffre1g is paired with a neighbour on its
        ' left, chiffre1d with one on its right, and chiffre1b with one below or with an anchor it
        ' sits on top of.
        chiffre1g = 4
        chiffre1d = 4
        chiffre1b = 5

        ' First attempt: put triangle15_3 to the right of a placed piece. Candidate names are
        ' triangleA_B, with A from 1 to 61 and B in 2, 4 and 6, which gives 183 names. Each name
        ' is searched for among all Panel1 controls, so names with no matching control are
        ' skipped.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces higher than socle1.Top minus the height of
                        ' triangle1_1 can serve as the anchor for a first-stage snap. The
                        ' neighbour searches that follow do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the 8 letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d".
                            ' couleur1 is assigned just before couleur_triangle() is called, and
                            ' couleur is tested just after it, so these steps must stay in this
                            ' order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a 10-pixel window each way around the slot right of the
                            ' anchor, at (ctrl.Left + 30, ctrl.Top). Example: an anchor at Left
                            ' 100, Top 200 and a drop at Left 138, Top 205 give 138 - 130 = 8 and
                            ' 205 - 200 = 5. Both are within range, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left + 30) <= 10 And triangle15_3.Left - (ctrl.Left + 30) >= -10 Then


                                ' The anchor's "d" code must be 2 or 4. Code 4 is also accepted by
                                ' the "g" test (with 1) and the "h" test (with 3), so it matches
                                ' on every side. The code is tested only once the piece is inside
                                ' the window, so distant anchors of any code are ignored.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is set to the same key before chiffrage() is called,
                                    ' and chiffred is read right after it. The anchor's number is
                                    ' kept in chiffre2d for row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snap to the exact slot and disable the piece, marking it as
                                    ' placed. The scan continues, so any remaining candidates are
                                    ' compared against this snapped position.
                                    triangle15_3.Top = ctrl.Top
                                    triangle15_3.Left = ctrl.Left + 30
                                    triangle15_3.Enabled = False


                                    trg1 = 1
                                Else
                                    ' The piece is inside an anchor's window but the code is
                                    ' wrong. It returns to triangle15_2's position and the handler
                                    ' stops, so no form opens and the counter is not touched.
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Side neighbour for the first placement: a placed piece exactly one slot further right
        ' (Left + 30, same Top) whose "g" code is 1 or 4. Exact equality is usable here because
        ' triangle15_3 now sits on coordinates taken from its anchor.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle15_3.Left + 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        ' The neighbour's number goes into chiffre3g and is paired
                                        ' in row 2 with chiffre1d, the piece's right-side number.
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with the wrong code undoes the
                                        ' snap. The piece goes back to triangle15_2's position and
                                        ' is re-enabled, because the snap had disabled it.
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True

                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Bottom neighbour: a placed piece exactly 53 pixels lower at the same Left, whose "h"
        ' code is 3 or 4. Example: triangle15_3 snapped at Top 200 matches a piece at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' The neighbour's number is stored in chiffre4h and paired
                                        ' in row 3 with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        triangle15_3.Enabled = True

                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run even when no first-stage placement matched. A disabled piece with an
        ' odd suffix (1, 3 or 5) at exactly the same Top and Left cancels the drop. triangle15_3
        ' has an odd suffix and is disabled after a snap, so its own name is excluded; otherwise
        ' it would always match itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                ' Exiting here also skips the left and above attempts, the form
                                ' and the counter. The piece ends up draggable again at
                                ' triangle15_2's position.
                                triangle15_3.Enabled = True
                                triangle15_3.Top = triangle15_2.Top
                                triangle15_3.Left = triangle15_2.Left
                                triangle15_3.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' A successful right-of-anchor snap opens a new calculseul form. The form is shown first
        ' and its labels are filled afterwards. Row 1 always holds the anchor pair; rows 2 and 3
        ' get operands only when trd1 or trh1 is set. operation selects the sign: 1 "+", 2 "-", 3
        ' "x", 4 ":". Any other value leaves row 1 unfilled.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares larger with > is placed first.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g

                Else


                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd() is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int yields 1 or 2.
                ' Example: Rnd() = 0.7 gives 2.4, then 2, so the piece's number is shown first.
                ' Randomize() reseeds from the system timer before each draw.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, with ":" as the
                ' sign.
                If chiffre2d > chiffre1g Then

                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g


                Else


                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with the piece's chiffre1d and applies
            ' the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d

                    Else


                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows in one form can show the
                    ' piece's number first or second independently.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then

                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d


                    Else


                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the bottom neighbour's chiffre4h with the piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else


                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b

                    Else


                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and in its result box,
            ' which is disabled. The total box is disabled only when both optional rows are
            ' missing, leaving row 1 as the only one to answer.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, both operands of each filled row get a prefix of
            ' nombrechiffre followed by " x". Rows 2 and 3 get the prefix only if their neighbour
            ' matched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If


            End If
        End If
        ' Second attempt, run only when no right-of-anchor snap happened: put the piece to the
        ' left of a placed piece. The window is centred on (ctrl.Left - 30, ctrl.Top), and the
        ' anchor's "g" code must be 1 or 4. Example: an anchor at Left 100 and a drop at Left 64
        ' give 64 - 70 = -6, which is in range, so the piece snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle15_3.Top - ctrl.Top <= 10 And triangle15_3.Top - ctrl.Top >= -10 And triangle15_3.Left - (ctrl.Left - 30) <= 10 And triangle15_3.Left - (ctrl.Left - 30) >= -10 Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        ' The anchor's number goes into chiffre2g for pairing with
                                        ' chiffre1d. gauche is set to 1 only on this path and is
                                        ' not cleared anywhere in this handler.
                                        chiffre2g = chiffreg

                                        triangle15_3.Top = ctrl.Top
                                        triangle15_3.Left = ctrl.Left - 30
                                        triangle15_3.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbour on the far side: a placed piece one slot further left (Left - 30,
            ' same Top) whose "d" code is 2 or 4. Its number goes into chiffre3d and is paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' triangle15_3 already sits 30 pixels left of its anchor, so
                                    ' this slot lies on the opposite side of the piece from the
                                    ' anchor.
                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Bottom neighbour for this placement, tested exactly as for the first one: 53 pixels
            ' lower, same Left, code 3 or 4, number into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle15_3.Top + 53 = ctrl3.Top And triangle15_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after the first attempt. A hit here exits before the third
            ' attempt is reached.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' calcul2 follows the layout of calcul1, with the sides swapped. Row 1 pairs the
            ' anchor's chiffre2g with chiffre1d, and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again puts the operand that compares larger first.
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d

                    Else


                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The order is again a 1-or-2 random draw: 1 shows the anchor's number first,
                    ' 2 shows the piece's number first.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d


                    Else


                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 is filled only if the far-left neighbour matched; otherwise the "/"
                ' placeholders below take over.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else


                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g


                        Else


                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses chiffre4h from the bottom-neighbour search of this second attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else


                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b

                        Else


                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Missing optional rows are shown as "/" with their result boxes disabled, exactly
                ' as in calcul1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier prefixes follow the same row rules as for calcul1.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If


                End If
            End If
        End If
        ' Third attempt, run only when neither side placement matched: put the piece above an
        ' anchor. The test amounts to Top within 10 of ctrl.Top - 53 and Left within 10 of
        ' ctrl.Left. Example: an anchor at Top 300 and a drop at Top 251 give 251 - 300 + 53 = 4,
        ' so the piece snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                If triangle15_3.Top - ctrl.Top + 53 <= 10 And triangle15_3.Top - ctrl.Top + 53 >= -10 And triangle15_3.Left - ctrl.Left <= 10 And triangle15_3.Left - ctrl.Left >= -10 Then


                                    ' The anchor's "h" code must be 3 or 4. Its number goes into
                                    ' chiffre2h and is paired in row 1 with the piece's chiffre1b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle15_3.Top = ctrl.Top - 53
                                        triangle15_3.Left = ctrl.Left
                                        triangle15_3.Enabled = False


                                        trg3 = 1

                                    Else
                                        triangle15_3.Top = triangle15_2.Top
                                        triangle15_3.Left = triangle15_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbour one slot to the left (Left - 30, same Top) with "d" code 2 or 4. Its
            ' number goes into chiffre3d and a match sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle15_3.Left - 30 = ctrl2.Left And triangle15_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Side neighbour one slot to the right (Left + 30, same Top) with "g" code 1 or 4. A
            ' match also sets trd3 and stores its number in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle15_3.Left + 30 = ctrl3.Left And triangle15_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle15_3.Top = triangle15_2.Top
                                            triangle15_3.Left = triangle15_2.Left
                                            triangle15_3.Enabled = True

                                            Exit Sub


                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Final overlap check for the above-anchor placement. A hit sends the piece back and
            ' skips the form and the counter.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle15_3.Top = ctrl4.Top And triangle15_3.Left = ctrl4.Left And ctrl4.Name <> "triangle15_3" Then
                                    triangle15_3.Enabled = True
                                    triangle15_3.Top = triangle15_2.Top
                                    triangle15_3.Left = triangle15_2.Left
                                    triangle15_3.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' calcul3 row 1 pairs chiffre2h with chiffre1b. Row 2 shows chiffre3d with chiffre1g
            ' when trd3 is set.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b

                    Else


                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same 1-or-2 random draw picks the operand order for multiplication in
                    ' this row.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then

                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b


                    Else


                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' Row 2 is filled whenever trd3 is 1, whichever side search set it.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else


                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g


                        Else


                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else


                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then

                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b

                        Else


                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no matched neighbour get "/" placeholders and disabled result boxes,
                ' as in the other two forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The multiplier prefixes are applied under the same conditions as in calcul1 and
                ' calcul2.
                If chiffremultiple = 1 Then

                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' At least one first-stage snap succeeded and no later check exited, so one more placed
        ' piece is counted and the total is written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If
        ' The piece fell inside no anchor's window, for example a drop onto empty space. It
        ' returns to triangle15_2's position, and its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle15_3.Top = triangle15_2.Top
            triangle15_3.Left = triangle15_2.Left

        End If

    End Sub


End Class
