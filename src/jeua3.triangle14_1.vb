' Handles the mouse release on the draggable piece triangle14_1 inside Panel1. A right-button
' release swaps the piece for its twin triangle14_2; any other release tries to lock the piece
' against one already placed on the board. Three anchor cases are tried in order: just right of a
' placed piece, just left of one, then just above one. Each later case runs only if the earlier
' ones found nothing. Each match reads the numbers on the touching edges through couleur_triangle
' and chiffrage, which share state with this handler through the couleur1, couleur, chiffre and
' chiffre* fields. An accepted drop opens a calculseul form with one operation row per touching
' edge and increments the piece counter; a rejected drop moves the piece back to triangle14_2's
' position.
Imports System.Data.OleDb
Imports System.Math
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Almost all state here is in class-level fields (trg*, trd*, trh*, chiffre*, couleur*, mul,
    ''' compteurtriangle), so the result also depends on fields this handler only reads, such as
    ''' operation, chiffremultiple and nombrechiffre.
    ''' </summary>
    Private Sub triangle14_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_1.MouseUpEvent
        ' Button 2 (right) hides triangle14_1 and brings triangle14_2 to the front. The checks below
        ' do not run on triangle14_1.
        If e.button = 2 Then
            triangle14_1.Visible = False
            triangle14_2.Visible = True
            ' BringToFront moves the twin to the top of Panel1's z-order, so it is drawn over, and
            ' gets mouse input before, any overlapping control.
            triangle14_2.BringToFront()
            Return
        End If
        ' Only a left-button release clears _mouseDown; a release of any other button except 2
        ' runs the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release because they are fields that outlive the
        ' call. trg1, trg2 and trg3 record which anchor case matched, and the trd* and trh* flags
        ' record accepted side and lower neighbours. Values left over from an earlier drop would
        ' otherwise open rows on the new calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed edge numbers of triangle14_1. chiffre1g is paired with a piece on
        ' its left, chiffre1d with a piece on its right, and chiffre1b with a piece directly above
        ' or below it.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1b = 9

        ' First anchor case. The loop scans every name triangleA_B with A from 1 to 61 and B in 2,
        ' 4 and 6, looking for a placed piece that triangle14_1 was dropped just to the right of.
        ' Each of the 183 names costs a full walk over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Names are built by concatenation: a = 7, b = 4 gives "triangle7_4". A name with
                ' no control in Panel1 never matches and is skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece as already placed. A candidate counts only
                        ' if its Top is above socle1.Top minus triangle1_1's height. For example,
                        ' with socle1.Top 500 and a height of 53 the limit is 447: a piece at Top
                        ' 460 is ignored and one at Top 440 is used.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle7_4" gives "coul7_4d". The trailing letter picks which edge
                            ' of the anchor is looked up; here it is the edge facing triangle14_1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur1 has to be set before couleur_triangle runs, and couleur is
                            ' read right after it, so these steps must keep this order.
                            couleur_triangle()
                            ' Tolerance test: triangle14_1 must lie within 10 pixels, on both
                            ' axes, of the slot 30 pixels right of the anchor at the same Top.
                            ' Example: an anchor at Left 100, Top 200 and a drop at Left 137, Top
                            ' 195 give offsets 7 and -5, so the drop matches.
                            If triangle14_1.Top - ctrl.Top <= 10 And triangle14_1.Top - ctrl.Top >= -10 And triangle14_1.Left - (ctrl.Left + 30) <= 10 And triangle14_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur 1 or 4 accepts the edge. Any other value rejects the
                                ' whole drop at once and returns, even if a later name in the scan
                                ' would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    ' chiffred is read right after chiffrage runs with chiffre
                                    ' set. It is copied into chiffre2d at once, before later
                                    ' chiffrage calls in this handler change it.
                                    chiffre2d = chiffred
                                    ' The snap puts the piece exactly on the slot: Left 130, Top
                                    ' 200 in the example above. The scan then continues and
                                    ' measures later candidates from this new position.
                                    triangle14_1.Top = ctrl.Top
                                    triangle14_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same way anchors
                                    ' are recognised in these scans.
                                    triangle14_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been snapped or disabled on this path, so
                                    ' only its position is reset, to triangle14_2's Top and Left.
                                    triangle14_1.Top = triangle14_2.Top
                                    triangle14_1.Left = triangle14_2.Left
                                    Return

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Side-neighbour check, run only when the first anchor matched. It looks for a placed
        ' even-suffixed piece exactly 30 pixels right of the snapped triangle14_1, at the same
        ' Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Suffix "g" picks the neighbour's edge that faces triangle14_1
                                ' from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact pixel equality is used because triangle14_1 now sits on a
                                ' position taken from its anchor. With triangle14_1 at Left 130,
                                ' Top 200, only a piece at Left 160, Top 200 matches.
                                If triangle14_1.Left + 30 = ctrl2.Left And triangle14_1.Top = ctrl2.Top Then
                                    ' couleur 3 or 4 accepts the neighbour. Its number is kept in
                                    ' chiffre3g, and trd1 enables the second row of the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after snapping undoes the snap completely:
                                        ' the position returns to triangle14_2's and Enabled is
                                        ' restored, since the first scan had disabled the piece.
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        triangle14_1.Enabled = True
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If
        ' Lower-neighbour check, also run only after the first anchor matched. It reads the
        ' neighbour's "h" edge and accepts couleur 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                ' The neighbour must be exactly 53 pixels lower at the same Left.
                                ' For example, triangle14_1 at Top 200, Left 130 matches a piece
                                ' at Top 253, Left 130.
                                If triangle14_1.Top + 53 = ctrl3.Top And triangle14_1.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number goes to chiffre4h, and trh1
                                        ' enables the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        triangle14_1.Enabled = True
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check on the odd-suffixed pieces (B = 1, 3, 5). If a placed one has exactly the
        ' same Top and Left as triangle14_1, the slot is already taken and the drop is undone.
        ' This check runs whether or not an anchor matched.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because triangle14_1 has an odd suffix
                            ' itself. It is left out by name so that it is never compared with its
                            ' own position.
                            If triangle14_1.Top = ctrl4.Top And triangle14_1.Left = ctrl4.Left And ctrl4.Name <> "triangle14_1" Then

                                ' The drop is undone and the handler returns before any form opens
                                ' or the counter changes.
                                triangle14_1.Enabled = True
                                triangle14_1.Top = triangle14_2.Top
                                triangle14_1.Left = triangle14_2.Left
                                triangle14_1.Enabled = True
                                Return

                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The calculation form is created only after every rejection path has had its chance to
        ' return. Each row pairs an edge number of the anchor or a neighbour with the matching
        ' edge number of triangle14_1.
        If trg1 = 1 Then


            ' A new calculseul instance is made for each accepted drop. Show is non-modal, so the
            ' handler carries on and fills the controls after it.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation picks the sign: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, shown as ":". Any other value leaves the first row's texts as the form
            ' sets them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. Example: chiffre2d 4 and chiffre1g
                ' 6 give "6 - 4". Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Int(2 * Rnd() + 1) is always 1 or 2:
                ' Rnd() = 0.3 gives Int(1.6) = 1 and keeps the anchor's number first, while Rnd()
                ' = 0.7 gives Int(2.4) = 2 and swaps the two. Randomize reseeds from the system
                ' timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when a side neighbour was accepted. It pairs chiffre3g
            ' with triangle14_1's chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then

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

            ' The third row is filled only when a lower neighbour was accepted. It pairs chiffre4h
            ' with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h

                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then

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
            ' A row with no neighbour shows "/" for both operands and the result, and its result
            ' box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When only the first row is active, the total box gets the same "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the label beside each filled operand shows nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Labels of "/" rows are left unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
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
        ' Second anchor case, tried only if the first found nothing. The scan is the same, but
        ' triangle14_1 must be within 10 pixels of the slot 30 pixels left of an anchor. The
        ' anchor's "g" edge is read and is accepted for couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 75,
                                ' Top 206 give 75 - 70 = 5 and 206 - 200 = 6. Both are within 10,
                                ' so the piece snaps to Left 70, Top 200.
                                If triangle14_1.Top - ctrl.Top <= 10 And triangle14_1.Top - ctrl.Top >= -10 And triangle14_1.Left - (ctrl.Left - 30) <= 10 And triangle14_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_1.Top = ctrl.Top
                                        triangle14_1.Left = ctrl.Left - 30
                                        triangle14_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour in this case is exactly 30 pixels to the left. Its "d" edge is
            ' read, accepted for couleur 1 or 4, and stored in chiffre3d with trd2 set.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle14_1.Left - 30 = ctrl2.Left And triangle14_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left
                                            triangle14_1.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour rule matches the first case: exactly 53 pixels lower at the same
            ' Left, couleur 2 or 4, filling chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    If triangle14_1.Top + 53 = ctrl3.Top And triangle14_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left
                                            triangle14_1.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first case. It runs even when no anchor matched;
            ' triangle14_1 is then still enabled and goes back to triangle14_2's place either way.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle14_1.Top = ctrl4.Top And triangle14_1.Left = ctrl4.Left And ctrl4.Name <> "triangle14_1" Then

                                    triangle14_1.Enabled = True
                                    triangle14_1.Top = triangle14_2.Top
                                    triangle14_1.Left = triangle14_2.Left
                                    triangle14_1.Enabled = True
                                    Return

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The form for the left-side case mirrors the first one. Row one pairs the anchor's
            ' chiffre2g with chiffre1d, row two pairs the left neighbour's chiffre3d with
            ' chiffre1g, and row three pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then


                Dim calculseul2 As New calculseul
                calculseul2.Show()
                ' Same sign selection as the first form; only the operands differ.
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Subtraction puts the larger number first, as in the first form.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication, using the same 1-or-2 draw as
                    ' before.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' The second row is filled only when trd2 shows that a left neighbour was
                ' accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when trh2 shows that a lower neighbour was
                ' accepted.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h

                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total get the same "/" and disabled state as in the first
                ' form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the first form, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third anchor case, tried only when neither side anchor matched. triangle14_1 must sit
        ' about 53 pixels above an anchor at about the same Left. The anchor's "h" edge is read
        ' and accepted for couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The test adds 53 to the vertical offset. Example: an anchor at
                                ' Top 200, Left 100 and a drop at Top 150, Left 104 give 150 - 200
                                ' + 53 = 3 and an offset of 4, so the drop matches.
                                If triangle14_1.Top - ctrl.Top + 53 <= 10 And triangle14_1.Top - ctrl.Top + 53 >= -10 And triangle14_1.Left - ctrl.Left <= 10 And triangle14_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 pixels above the
                                        ' anchor: Top 147, Left 100 in the example.
                                        triangle14_1.Top = ctrl.Top - 53
                                        triangle14_1.Left = ctrl.Left
                                        triangle14_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_1.Top = triangle14_2.Top
                                        triangle14_1.Left = triangle14_2.Left
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours are looked for on both sides in this case. This pass checks 30
            ' pixels to the left, reads the "d" edge into chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle14_1.Left - 30 = ctrl2.Left And triangle14_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left
                                            triangle14_1.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This pass checks 30 pixels to the right. couleur is looked up with a "g" suffix, and
            ' acceptance stores chiffreg in chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_1.Left + 30 = ctrl3.Left And triangle14_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' The right neighbour sets the same flag as the left
                                            ' one, so trd3 alone cannot tell which side was
                                            ' matched.
                                            trd3 = 1
                                        Else
                                            triangle14_1.Top = triangle14_2.Top
                                            triangle14_1.Left = triangle14_2.Left
                                            triangle14_1.Enabled = True
                                            Return

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap check as in the other two cases, run before any form opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle14_1.Top = ctrl4.Top And triangle14_1.Left = ctrl4.Left And ctrl4.Name <> "triangle14_1" Then

                                    triangle14_1.Enabled = True
                                    triangle14_1.Top = triangle14_2.Top
                                    triangle14_1.Left = triangle14_2.Left
                                    triangle14_1.Enabled = True
                                    Return

                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The form for the above case pairs the anchor's chiffre2h with triangle14_1's
            ' chiffre1b in row one. When trd3 is set, row two pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then


                Dim calculseul3 As New calculseul
                calculseul3.Show()
                ' Same four operation rules as the other two forms.
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h

                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h

                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Empty rows and the total get "/" and are disabled, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Any accepted placement, whichever case matched, adds one to compteurtriangle and shows
        ' it in the compteur control. Rejected drops returned earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = compteurtriangle
        End If
        ' With no anchor at all, the piece goes back to triangle14_2's position and stays enabled,
        ' and no form is opened.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_1.Top = triangle14_2.Top
            triangle14_1.Left = triangle14_2.Left
        End If

    End Sub

End Class
