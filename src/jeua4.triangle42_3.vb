' Handles the release of the draggable piece triangle42_3 on Panel1. A right-click swaps it for
' triangle42_4; any other release tries to snap it against a disabled piece already on the board.
' Three placements are tried in order: anchor on its left, anchor on its right, anchor below it.
' Each placement is gated by the color code that couleur_triangle leaves in couleur and reads edge
' values that chiffrage leaves in chiffred, chiffreg or chiffreh. After a snap, exact neighbors
' are looked up, an exact overlap cancels the drop, and a new calculseul window gets one operation
' row per touching edge, using the shared operation mode. Drops that are rejected or land nowhere
' send the piece back to triangle42_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Steps run in a fixed order: reset the flags, try the three placements (each later one is
    ''' skipped once an earlier one snapped), check for overlap, fill the calculseul window, then
    ''' count or send the piece back. Every Exit Sub below comes before the window is created and
    ''' before the counter is raised, so a rejected drop leaves neither a window nor a count.
    ''' </summary>
    Private Sub triangle42_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_3.MouseUpEvent
        ' A release with button value 2 only swaps the visible piece and brings triangle42_4 to
        ' the front. It exits before the flags are reset, so the previous drop's flag values stay
        ' as they were.
        If e.button = 2 Then
            Me.triangle42_3.Visible = False
            Me.triangle42_4.Visible = True
            Me.triangle42_4.BringToFront()
            Exit Sub
        End If
        ' Only button value 1 clears _mouseDown. A release with any other value except 2 still
        ' runs all the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared in this handler and every later test reads them, so
        ' they are cleared on each release. For placement 1, 2 or 3, trg marks the first snap, trd
        ' a side neighbor and trh a neighbor below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are triangle42_3's own fixed values. chiffre1g is paired with values read under
        ' the d suffix, chiffre1d with values read under g, and chiffre1b with values read under
        ' h. For example, with operation 1 and a left anchor whose d value is 5, row 1 shows 5 +
        ' 7.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1b = 7
        '1 Triangle à droite
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The built name is kept in the field triangle because Mid below reads its suffix.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only a disabled control can anchor, and its Top must lie above
                        ' socle1.Top minus Triangle1_1.Height. For example, with socle1.Top 500
                        ' and a height of 53, the anchor's Top must be under 447. The neighbor
                        ' searches that follow do not apply this limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - Triangle1_1.Height) Then
                            ' "triangle" has eight characters, so Mid from position 9 returns the
                            ' suffix after it: triangle5_2 gives "5_2", so couleur1 becomes
                            ' "coul5_2d". The length 12 is longer than any suffix built here, so
                            ' the whole remainder is taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, with couleur1 set just
                            ' before it, so the call has to stay between those two steps.
                            couleur_triangle()
                            ' This is the snap window: triangle42_3 must be within 10 pixels on
                            ' each axis of the point 30 pixels right of the anchor. For example,
                            ' an anchor at Left 100, Top 200 and the piece at Left 137, Top 195
                            ' give 7 and -5, both inside the window, so the piece snaps to Left
                            ' 130, Top 200.
                            If Me.triangle42_3.Top - ctrl.Top <= 10 And Me.triangle42_3.Top - ctrl.Top >= -10 And Me.triangle42_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle42_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only color codes 1 and 4 accept this join. Any other code
                                ' rejects the drop outright; the other two placements are not
                                ' tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same "coul" name as couleur1, and the value
                                    ' chiffrage leaves in chiffred is saved as chiffre2d for row
                                    ' 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece's Top and Left are set exactly from the anchor,
                                    ' which lets the later neighbor and overlap tests compare with
                                    ' plain equality.
                                    Me.triangle42_3.Top = ctrl.Top
                                    Me.triangle42_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The rejection
                                    ' branches further down set Enabled back to True when they
                                    ' send the piece home.
                                    Me.triangle42_3.Enabled = False
                                    ' Setting trg1 makes placements 2 and 3 skip and selects the
                                    ' first window fill.
                                    trg1 = 1
                                Else
                                    ' Rejection returns triangle42_3 to triangle42_2's position
                                    ' and exits, so no window appears and the counter does not
                                    ' change.
                                    Me.triangle42_3.Top = Me.triangle42_2.Top
                                    Me.triangle42_3.Left = Me.triangle42_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'triangle à gauche
        If trg1 = 1 Then
            ' After a left-anchored snap, this looks for a disabled even-suffixed control exactly
            ' 30 pixels to the right, reading its g value.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    ' The name is rebuilt here in triangle2 so that the name from the first scan
                    ' stays unchanged.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this search does not check the control's
                            ' height against socle1.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, the piece at Left 130, Top 200 matches a control at
                                ' Left 160, Top 200.
                                If Me.triangle42_3.Left + 30 = ctrl2.Left And Me.triangle42_3.Top = ctrl2.Top Then
                                    ' Any code from 1 to 4 accepts this side join; other codes
                                    ' reject the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also restores Enabled to True because the
                                        ' snap above had disabled the piece.
                                        Me.triangle42_3.Top = Me.triangle42_2.Top
                                        Me.triangle42_3.Left = Me.triangle42_2.Left
                                        Me.triangle42_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a neighbor directly below: same Left, Top larger by 53, read under h,
        ' accepted only for codes 2 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, the piece at Top 200, Left 130 matches a control at
                                ' Top 253, Left 130.
                                If Me.triangle42_3.Top + 53 = ctrl3.Top And Me.triangle42_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is paired with chiffre1b in row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A wrong code below cancels the whole drop, even if a
                                        ' side neighbor was already accepted.
                                        Me.triangle42_3.Top = Me.triangle42_2.Top
                                        Me.triangle42_3.Left = Me.triangle42_2.Left
                                        Me.triangle42_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check scans the odd suffixes 1, 3 and 5. Any disabled control of that kind
        ' sitting at exactly the same Top and Left as triangle42_3 cancels the drop. This scan
        ' runs even when no snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test skips triangle42_3 itself. It has suffix 3 and is
                            ' disabled after a snap, so without this test it would always match
                            ' its own position.
                            If Me.triangle42_3.Top = ctrl4.Top And Me.triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then

                                ' Enabled is set to True before and after the move, and the
                                ' handler exits before any window is shown or any count is made.
                                Me.triangle42_3.Enabled = True
                                Me.triangle42_3.Top = Me.triangle42_2.Top
                                Me.triangle42_3.Left = Me.triangle42_2.Left
                                Me.triangle42_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' This fills the exercise for placement 1. Row 1 (chiffre1, signe1, chiffre2) is always
        ' filled; row 2 is filled only with trd1 set and row 3 only with trh1 set.
        If trg1 = 1 Then

            Dim uneop4 As New calculseul
            ' A new calculseul instance is created and shown on every accepted drop, and its
            ' fields are filled after Show.
            uneop4.Show()
            ' operation picks the sign. 1 is addition with the anchor value first, 2 is
            ' subtraction and 4 is division with the larger value first, and 3 is multiplication
            ' in random order. For example, operation 1 with chiffre2d 5 shows 5 + 7.
            If operation = 1 Then
                uneop4.chiffre1.Text = chiffre2d
                uneop4.chiffre2.Text = chiffre1g
                uneop4.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger value first: with chiffre2d 3 and chiffre1g 7 the row reads 7 - 3. Equal
                ' values fall to Else, which gives the same row either way.
                If chiffre2d > chiffre1g Then
                    uneop4.chiffre1.Text = chiffre2d
                    uneop4.chiffre2.Text = chiffre1g
                Else
                    uneop4.chiffre1.Text = chiffre1g
                    uneop4.chiffre2.Text = chiffre2d
                End If
                uneop4.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd from the system timer. Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2, which picks the operand order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    uneop4.chiffre1.Text = chiffre2d
                    uneop4.chiffre2.Text = chiffre1g
                Else
                    uneop4.chiffre1.Text = chiffre1g
                    uneop4.chiffre2.Text = chiffre2d
                End If
                uneop4.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so 3 and 7 show as 7 :
                ' 3.
                If chiffre2d > chiffre1g Then
                    uneop4.chiffre1.Text = chiffre2d
                    uneop4.chiffre2.Text = chiffre1g
                Else
                    uneop4.chiffre1.Text = chiffre1g
                    uneop4.chiffre2.Text = chiffre2d
                End If
                uneop4.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbor's chiffre3g with the fixed chiffre1d (3), using the
            ' same rules for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    uneop4.chiffre3.Text = chiffre3g
                    uneop4.chiffre4.Text = chiffre1d
                    uneop4.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre3g 2 and chiffre1d 3 the subtraction row reads 3 -
                    ' 2.
                    If chiffre3g > chiffre1d Then
                        uneop4.chiffre3.Text = chiffre3g
                        uneop4.chiffre4.Text = chiffre1d
                    Else
                        uneop4.chiffre3.Text = chiffre1d
                        uneop4.chiffre4.Text = chiffre3g
                    End If
                    uneop4.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This is a new random draw, so rows 2 and 3 may order their operands
                    ' differently from row 1.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        uneop4.chiffre3.Text = chiffre3g
                        uneop4.chiffre4.Text = chiffre1d
                    Else
                        uneop4.chiffre3.Text = chiffre1d
                        uneop4.chiffre4.Text = chiffre3g
                    End If
                    uneop4.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        uneop4.chiffre3.Text = chiffre3g
                        uneop4.chiffre4.Text = chiffre1d
                    Else
                        uneop4.chiffre3.Text = chiffre1d
                        uneop4.chiffre4.Text = chiffre3g
                    End If
                    uneop4.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbor's chiffre4h with the fixed chiffre1b (7).
            If trh1 = 1 Then

                If operation = 1 Then
                    uneop4.chiffre5.Text = chiffre4h
                    uneop4.chiffre6.Text = chiffre1b
                    uneop4.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre4h 9 the row reads 9 - 7; with chiffre4h 4 it reads
                    ' 7 - 4.
                    If chiffre4h > chiffre1b Then
                        uneop4.chiffre5.Text = chiffre4h
                        uneop4.chiffre6.Text = chiffre1b
                    Else
                        uneop4.chiffre5.Text = chiffre1b
                        uneop4.chiffre6.Text = chiffre4h
                    End If
                    uneop4.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        uneop4.chiffre5.Text = chiffre4h
                        uneop4.chiffre6.Text = chiffre1b
                    Else
                        uneop4.chiffre5.Text = chiffre1b
                        uneop4.chiffre6.Text = chiffre4h
                    End If
                    uneop4.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        uneop4.chiffre5.Text = chiffre4h
                        uneop4.chiffre6.Text = chiffre1b
                    Else
                        uneop4.chiffre5.Text = chiffre1b
                        uneop4.chiffre6.Text = chiffre4h
                    End If
                    uneop4.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbor gets "/" in both operand boxes and in its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                uneop4.chiffre3.Text = "/"
                uneop4.chiffre4.Text = "/"
                uneop4.resultat2.Text = "/"
                uneop4.resultat2.Enabled = False
            End If
            ' The same marking applies to row 3 when no neighbor below was found.
            If trh1 = 0 Then
                uneop4.chiffre5.Text = "/"
                uneop4.chiffre6.Text = "/"
                uneop4.resultat3.Text = "/"
                uneop4.resultat3.Enabled = False
            End If
            ' With neither extra row, the total box is also marked "/" and disabled, which leaves
            ' only row 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                uneop4.total.Text = "/"
                uneop4.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each filled row get nombrechiffre
            ' followed by " x"; for example, nombrechiffre 3 gives "3 x". Rows marked "/" are left
            ' without these labels.
            If chiffremultiple = 1 Then
                uneop4.m1.Text = nombrechiffre & " x"
                uneop4.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    uneop4.m3.Text = nombrechiffre & " x"
                    uneop4.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    uneop4.m5.Text = nombrechiffre & " x"
                    uneop4.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Placement 2 runs only when placement 1 did not snap. It puts triangle42_3 30 pixels left
        ' of an anchor, reads the anchor's g value and accepts codes 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - Triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 100, Top 200 and the piece at
                                ' Left 75, Top 204 give 75 - 70 = 5 and 4, so the piece snaps to
                                ' Left 70, Top 200.
                                If Me.triangle42_3.Top - ctrl.Top <= 10 And Me.triangle42_3.Top - ctrl.Top >= -10 And Me.triangle42_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle42_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle42_3.Top = ctrl.Top
                                        Me.triangle42_3.Left = ctrl.Left - 30
                                        Me.triangle42_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here and by no other placement in this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        ' Here too a bad code sends the piece home without trying
                                        ' placement 3.
                                        Me.triangle42_3.Top = Me.triangle42_2.Top
                                        Me.triangle42_3.Left = Me.triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For placement 2, the side neighbor must sit exactly 30 pixels to the left. It is
            ' read under d, accepts codes 1 or 4, and supplies chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, the piece at Left 70, Top 200 matches a control
                                    ' at Left 40, Top 200.
                                    If Me.triangle42_3.Left - 30 = ctrl2.Left And Me.triangle42_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle42_3.Top = Me.triangle42_2.Top
                                            Me.triangle42_3.Left = Me.triangle42_2.Left
                                            Me.triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This neighbor search matches the one in placement 1: a neighbor exactly 53 pixels
            ' below, read under h, accepting codes 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If Me.triangle42_3.Top + 53 = ctrl3.Top And Me.triangle42_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle42_3.Top = Me.triangle42_2.Top
                                            Me.triangle42_3.Left = Me.triangle42_2.Left
                                            Me.triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap cancel as in placement 1. It runs before the window is
            ' built, so a cancelled drop opens nothing.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If Me.triangle42_3.Top = ctrl4.Top And Me.triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then

                                    Me.triangle42_3.Enabled = True
                                    Me.triangle42_3.Top = Me.triangle42_2.Top
                                    Me.triangle42_3.Left = Me.triangle42_2.Left
                                    Me.triangle42_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This fills the window for placement 2. Row 1 pairs chiffre2g with chiffre1d (3), row
            ' 2 pairs chiffre3d with chiffre1g (7), and row 3 pairs chiffre4h with chiffre1b (7).
            If trg2 = 1 Then

                Dim uneop4 As New calculseul
                uneop4.Show()
                ' For example, operation 1 with chiffre2g 4 shows 4 + 3.
                If operation = 1 Then
                    uneop4.chiffre1.Text = chiffre2g
                    uneop4.chiffre2.Text = chiffre1d
                    uneop4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre2g 8 the subtraction row reads 8 - 3; with 2 it
                    ' reads 3 - 2.
                    If chiffre2g > chiffre1d Then
                        uneop4.chiffre1.Text = chiffre2g
                        uneop4.chiffre2.Text = chiffre1d
                    Else
                        uneop4.chiffre1.Text = chiffre1d
                        uneop4.chiffre2.Text = chiffre2g
                    End If
                    uneop4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        uneop4.chiffre1.Text = chiffre2g
                        uneop4.chiffre2.Text = chiffre1d
                    Else
                        uneop4.chiffre1.Text = chiffre1d
                        uneop4.chiffre2.Text = chiffre2g
                    End If
                    uneop4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        uneop4.chiffre1.Text = chiffre2g
                        uneop4.chiffre2.Text = chiffre1d
                    Else
                        uneop4.chiffre1.Text = chiffre1d
                        uneop4.chiffre2.Text = chiffre2g
                    End If
                    uneop4.signe1.Text = ":"
                End If

                ' Row 2 is filled only if the left-side neighbor search set trd2.
                If trd2 = 1 Then

                    If operation = 1 Then
                        uneop4.chiffre3.Text = chiffre3d
                        uneop4.chiffre4.Text = chiffre1g
                        uneop4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, with chiffre3d 5 and chiffre1g 7 the row reads 7 - 5.
                        If chiffre3d > chiffre1g Then
                            uneop4.chiffre3.Text = chiffre3d
                            uneop4.chiffre4.Text = chiffre1g
                        Else
                            uneop4.chiffre3.Text = chiffre1g
                            uneop4.chiffre4.Text = chiffre3d
                        End If
                        uneop4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            uneop4.chiffre3.Text = chiffre3d
                            uneop4.chiffre4.Text = chiffre1g
                        Else
                            uneop4.chiffre3.Text = chiffre1g
                            uneop4.chiffre4.Text = chiffre3d
                        End If
                        uneop4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            uneop4.chiffre3.Text = chiffre3d
                            uneop4.chiffre4.Text = chiffre1g
                        Else
                            uneop4.chiffre3.Text = chiffre1g
                            uneop4.chiffre4.Text = chiffre3d
                        End If
                        uneop4.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the same pairing as placement 1's row 3, because both placements fill
                ' chiffre4h from the neighbor below.
                If trh2 = 1 Then
                    If operation = 1 Then
                        uneop4.chiffre5.Text = chiffre4h
                        uneop4.chiffre6.Text = chiffre1b
                        uneop4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            uneop4.chiffre5.Text = chiffre4h
                            uneop4.chiffre6.Text = chiffre1b
                        Else
                            uneop4.chiffre5.Text = chiffre1b
                            uneop4.chiffre6.Text = chiffre4h
                        End If
                        uneop4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            uneop4.chiffre5.Text = chiffre4h
                            uneop4.chiffre6.Text = chiffre1b
                        Else
                            uneop4.chiffre5.Text = chiffre1b
                            uneop4.chiffre6.Text = chiffre4h
                        End If
                        uneop4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            uneop4.chiffre5.Text = chiffre4h
                            uneop4.chiffre6.Text = chiffre1b
                        Else
                            uneop4.chiffre5.Text = chiffre1b
                            uneop4.chiffre6.Text = chiffre4h
                        End If
                        uneop4.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbor are marked "/" and their result boxes are disabled, as
                ' in placement 1.
                If trd2 = 0 Then
                    uneop4.chiffre3.Text = "/"
                    uneop4.chiffre4.Text = "/"
                    uneop4.resultat2.Text = "/"
                    uneop4.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    uneop4.chiffre5.Text = "/"
                    uneop4.chiffre6.Text = "/"
                    uneop4.resultat3.Text = "/"
                    uneop4.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    uneop4.total.Text = "/"
                    uneop4.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in placement 1: row 1 always gets
                ' them, and rows 2 and 3 only when filled.
                If chiffremultiple = 1 Then
                    uneop4.m1.Text = nombrechiffre & " x"
                    uneop4.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        uneop4.m3.Text = nombrechiffre & " x"
                        uneop4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        uneop4.m5.Text = nombrechiffre & " x"
                        uneop4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Placement 3 runs only when neither side placement snapped. It puts triangle42_3 53
        ' pixels above an anchor at the same Left, reads the anchor's h value and accepts codes 2
        ' or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - Triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, an anchor at Top 300, Left 100 and the piece at Top
                                ' 250, Left 104 give 250 - 300 + 53 = 3 and 4, both within 10, so
                                ' the piece snaps to Top 247, Left 100.
                                If Me.triangle42_3.Top - ctrl.Top + 53 <= 10 And Me.triangle42_3.Top - ctrl.Top + 53 >= -10 And Me.triangle42_3.Left - ctrl.Left <= 10 And Me.triangle42_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        Me.triangle42_3.Top = ctrl.Top - 53
                                        Me.triangle42_3.Left = ctrl.Left
                                        Me.triangle42_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle42_3.Top = Me.triangle42_2.Top
                                        Me.triangle42_3.Left = Me.triangle42_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a side neighbor exactly 30 pixels to the left, read under d and
            ' accepting codes 1 or 4. It fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, the piece at Left 100, Top 247 matches a
                                    ' control at Left 70, Top 247.
                                    If Me.triangle42_3.Left - 30 = ctrl2.Left And Me.triangle42_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle42_3.Top = Me.triangle42_2.Top
                                            Me.triangle42_3.Left = Me.triangle42_2.Left
                                            Me.triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for the other side, exactly 30 pixels to the right, read under g and
            ' accepting codes 1 to 4. It sets the same trd3 flag as the left-side search, so row 2
            ' is shown when either side has a neighbor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If Me.triangle42_3.Left + 30 = ctrl3.Left And Me.triangle42_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle42_3.Top = Me.triangle42_2.Top
                                            Me.triangle42_3.Left = Me.triangle42_2.Left
                                            Me.triangle42_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap cancel as in the other placements, again before any window
            ' is created.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If Me.triangle42_3.Top = ctrl4.Top And Me.triangle42_3.Left = ctrl4.Left And ctrl4.Name <> "triangle42_3" Then

                                    Me.triangle42_3.Enabled = True
                                    Me.triangle42_3.Top = Me.triangle42_2.Top
                                    Me.triangle42_3.Left = Me.triangle42_2.Left
                                    Me.triangle42_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This fills the window for placement 3. Row 1 pairs the anchor's chiffre2h with
            ' chiffre1b (7), and row 2 pairs chiffre3d with chiffre1g (7).
            If trg3 = 1 Then

                Dim uneop4 As New calculseul
                uneop4.Show()
                If operation = 1 Then
                    uneop4.chiffre1.Text = chiffre2h
                    uneop4.chiffre2.Text = chiffre1b
                    uneop4.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, with chiffre2h 9 the row reads 9 - 7; with chiffre2h 7 the
                    ' values are equal and the Else branch shows 7 - 7.
                    If chiffre2h > chiffre1b Then
                        uneop4.chiffre1.Text = chiffre2h
                        uneop4.chiffre2.Text = chiffre1b
                    Else
                        uneop4.chiffre1.Text = chiffre1b
                        uneop4.chiffre2.Text = chiffre2h
                    End If
                    uneop4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order for row 1 is drawn separately from later rows.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        uneop4.chiffre1.Text = chiffre2h
                        uneop4.chiffre2.Text = chiffre1b
                    Else
                        uneop4.chiffre1.Text = chiffre1b
                        uneop4.chiffre2.Text = chiffre2h
                    End If
                    uneop4.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        uneop4.chiffre1.Text = chiffre2h
                        uneop4.chiffre2.Text = chiffre1b
                    Else
                        uneop4.chiffre1.Text = chiffre1b
                        uneop4.chiffre2.Text = chiffre2h
                    End If
                    uneop4.signe1.Text = ":"
                End If
                ' Row 2 appears whenever trd3 was set by either side search.
                If trd3 = 1 Then


                    If operation = 1 Then
                        uneop4.chiffre3.Text = chiffre3d
                        uneop4.chiffre4.Text = chiffre1g
                        uneop4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            uneop4.chiffre3.Text = chiffre3d
                            uneop4.chiffre4.Text = chiffre1g
                        Else
                            uneop4.chiffre3.Text = chiffre1g
                            uneop4.chiffre4.Text = chiffre3d
                        End If
                        uneop4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            uneop4.chiffre3.Text = chiffre3d
                            uneop4.chiffre4.Text = chiffre1g
                        Else
                            uneop4.chiffre3.Text = chiffre1g
                            uneop4.chiffre4.Text = chiffre3d
                        End If
                        uneop4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            uneop4.chiffre3.Text = chiffre3d
                            uneop4.chiffre4.Text = chiffre1g
                        Else
                            uneop4.chiffre3.Text = chiffre1g
                            uneop4.chiffre4.Text = chiffre3d
                        End If
                        uneop4.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then

                    If operation = 1 Then
                        uneop4.chiffre5.Text = chiffre4h
                        uneop4.chiffre6.Text = chiffre1b
                        uneop4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            uneop4.chiffre5.Text = chiffre4h
                            uneop4.chiffre6.Text = chiffre1b
                        Else
                            uneop4.chiffre5.Text = chiffre1b
                            uneop4.chiffre6.Text = chiffre4h
                        End If
                        uneop4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            uneop4.chiffre5.Text = chiffre4h
                            uneop4.chiffre6.Text = chiffre1b
                        Else
                            uneop4.chiffre5.Text = chiffre1b
                            uneop4.chiffre6.Text = chiffre4h
                        End If
                        uneop4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            uneop4.chiffre5.Text = chiffre4h
                            uneop4.chiffre6.Text = chiffre1b
                        Else
                            uneop4.chiffre5.Text = chiffre1b
                            uneop4.chiffre6.Text = chiffre4h
                        End If
                        uneop4.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows are marked "/" and disabled, as in the other placements.
                If trd3 = 0 Then
                    uneop4.chiffre3.Text = "/"
                    uneop4.chiffre4.Text = "/"
                    uneop4.resultat2.Text = "/"
                    uneop4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    uneop4.chiffre5.Text = "/"
                    uneop4.chiffre6.Text = "/"
                    uneop4.resultat3.Text = "/"
                    uneop4.resultat3.Enabled = False
                End If
                ' With both extra rows empty, only row 1 remains active and total is disabled.
                If trd3 = 0 And trh3 = 0 Then
                    uneop4.total.Text = "/"
                    uneop4.total.Enabled = False
                End If

                ' When chiffremultiple is 1, the multiplier labels are added only to rows that
                ' were filled.
                If chiffremultiple = 1 Then
                    uneop4.m1.Text = nombrechiffre & " x"
                    uneop4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        uneop4.m3.Text = nombrechiffre & " x"
                        uneop4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        uneop4.m5.Text = nombrechiffre & " x"
                        uneop4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter rises by one only for a drop that snapped and was not cancelled, since every
        ' cancel path exits earlier. The new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = compteurtriangle
        End If


        ' With no snap at all, the piece goes back to triangle42_2's position. It was never
        ' disabled on this path, so Enabled is not touched.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            Me.triangle42_3.Top = Me.triangle42_2.Top
            Me.triangle42_3.Left = Me.triangle42_2.Left
        End If


    End Sub
End Class
