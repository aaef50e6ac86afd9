' Handles the release of the tile triangle49_5 on Panel1. It tries to snap the tile next to an
' already placed tile and checks the edges of the placed tiles it then touches with colour tests.
' If a test fails or the slot is already taken, it moves the tile back to triangle49_2's position.
' Placement is tried in a fixed order: to the right of an anchor tile, then to its left, then 53
' pixels above it, and each later attempt runs only when the earlier ones found no anchor. Every
' test builds a key such as coul12_4d in couleur1 or chiffre, calls couleur_triangle or chiffrage,
' then reads the shared variables couleur, chiffred, chiffreg or chiffreh. On success it opens a
' calculseul window with one to three arithmetic problems built from the neighbours' numbers and
' this tile's fixed numbers, and adds one to the placed-tile counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle49_5, whatever the button. Every Exit Sub after the
    ''' right-button test follows a move back to triangle49_2's position, and the counter is only
    ''' raised at the very end, so an early return never leaves a counted or half-checked placement.
    ''' </summary>
    Private Sub triangle49_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_5.MouseUpEvent
        ' The right button swaps this tile for triangle49_6 and brings that one to the front. The
        ' placement checks below do not run for triangle49_5 after a right release.
        If (e.button = 2) Then
            triangle49_5.Visible = False
            triangle49_6.Visible = True
            triangle49_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any other button that is not the right one still
        ' runs all the placement logic below but leaves _mouseDown as it was.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' All nine flags are shared state that decide which attempt runs and which dialog rows get
        ' filled, so they are cleared on each release; a 1 left over from an earlier drop would
        ' skip the right-of attempt or show rows not matched this time. Names ending in 1, 2 and 3
        ' belong to the right-of, left-of and above attempts in that order.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own three numbers, fixed for triangle49_5. Each is the second operand of a
        ' dialog row: chiffre1g pairs with a value read through a d key, chiffre1d with one read
        ' through a g key, and chiffre1b with one read through an h key.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 2

        ' First attempt: scan the names triangle1_2 through triangle61_6 with an even second index
        ' (61 x 3 = 183 names), walking all of Panel1's controls for each name. A name with no
        ' control is skipped, and the scan does not stop at the first anchor it finds.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If (ctrl.Name = triangle) Then
                        ' An anchor must already be placed (Enabled False) and its Top must be
                        ' more than triangle1_1's height above socle1's top. For example, with
                        ' socle1.Top 500 and a height of 60, only tiles with Top below 440
                        ' qualify. The neighbour scans further down have no such limit.
                        If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of triangle and keeps
                            ' the rest, so triangle12_4 gives coul12_4d. The length 12 only caps
                            ' the slice and is longer than any name in this range.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' first; every colour test below uses the same set, call and read
                            ' order.
                            couleur_triangle()
                            ' Snap window: the drop must lie within 10 pixels, both ways, of the
                            ' spot 30 pixels right of the anchor at the same height. Example: an
                            ' anchor at Left 100, Top 200 and a release at Left 135, Top 195 give
                            ' 135 - 130 = 5 and 195 - 200 = -5, both inside, so the tile snaps to
                            ' Left 130, Top 200.
                            If (triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left + 30) <= 10 And triangle49_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 is accepted for a right-of placement. Any
                                ' other value on an anchor inside the window rejects the drop at
                                ' once, even if a later anchor in the scan would have matched.
                                If (couleur = 3 Or couleur = 4) Then
                                    ' chiffrage gets the same key as the colour test, and its
                                    ' result is read from chiffred. That value becomes the left
                                    ' operand of the first dialog row in this attempt.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is needed because the neighbour
                                    ' and occupancy scans below compare positions with =, not with
                                    ' a window, and they use these snapped coordinates.
                                    triangle49_5.Top = ctrl.Top
                                    triangle49_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. Placed tiles are exactly
                                    ' what every scan here looks for, which is why the occupancy
                                    ' check later has to leave triangle49_5 out by name.
                                    triangle49_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection sends the tile back to triangle49_2's position and
                                    ' returns before the counter or the dialog is reached.
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour on the side away from the anchor: a placed even-indexed tile whose Left is
        ' exactly 30 more and whose Top is equal. Its g key must give couleur 1 or 4, and its
        ' number becomes chiffre3g for the second dialog row.
        If (trg1 = 1) Then      '  trous à guauche
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If (ctrl2.Name = triangle2) Then
                            If (ctrl2.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap set Left to the
                                ' anchor's Left + 30. For example, a tile snapped at Left 130
                                ' needs this neighbour at Left 160 and the same Top.
                                If (triangle49_5.Left + 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top) Then
                                    ' A neighbour that fails the colour test undoes the whole
                                    ' placement. The position goes back to triangle49_2, Enabled
                                    ' returns to True (it was set False on snapping), and the
                                    ' handler ends without counting.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Neighbour below: a placed even-indexed tile whose Top is exactly 53 greater at the same
        ' Left, tested through its h key. Couleur 1 to 4 are all accepted, so only a value outside
        ' 1..4 rejects the drop; a match feeds chiffre4h into the third dialog row.
        If (trg1 = 1) Then      ' trous haut
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, a tile snapped at Top 200, Left 130 needs the tile
                                ' below at Top 253, Left 130.
                                If (triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left) Then
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is written by the below-neighbour check of
                                        ' both the first and second attempts and is read by row
                                        ' three of either dialog.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        triangle49_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check over the odd-indexed names (_1, _3, _5): if a placed one already sits at
        ' exactly this tile's position, the drop is undone. It runs whether or not the right-of
        ' attempt snapped. When nothing snapped, the tile is still where it was released, so only
        ' an exact pixel match triggers it.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If (ctrl4.Name = triangle4) Then
                        If (ctrl4.Enabled = False) Then
                            ' triangle49_5 is itself odd-indexed and, once snapped, is disabled at
                            ' its own position. Without the name test, every successful snap would
                            ' be rejected for matching itself.
                            If (triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5") Then
                                triangle49_5.Enabled = True
                                triangle49_5.Top = triangle49_2.Top
                                triangle49_5.Left = triangle49_2.Left
                                triangle49_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The problem window is built only when all checks passed, since every rejection exits
        ' earlier. seul is a new calculseul shown before its fields are filled. Row one always
        ' comes from the anchor (chiffre2d with chiffre1g); rows two and three appear only when
        ' trd1 or trh1 is set.
        If (trg1 = 1) Then
            Dim seul As New calculseul
            seul.Show()
            ' operation picks the sign: 1 adds in fixed order, 2 and 4 put the larger number
            ' first, and 3 multiplies in random order. A value outside 1..4 leaves the row's text
            ' as it was.
            If (operation = 1) Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' Putting the larger number first makes the difference zero or more. For example,
                ' chiffre2d 5 and chiffre1g 1 give 5 - 1. On a tie the else branch puts chiffre1g
                ' first, which shows the same two numbers.
                If (chiffre2d > chiffre1g) Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) gives 1 or 2.
                ' Rnd is in [0, 1), so 2 * Rnd + 1 is in [1, 3), which truncates to 1 when Rnd is
                ' below 0.5 and to 2 otherwise. The result picks which operand is printed first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If (mul = 1) Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division uses the same larger-first order as subtraction; for example, chiffre2d
                ' 8 and chiffre1g 1 read 8 : 1.
                If (chiffre2d > chiffre1g) Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = ":"
            End If
            ' Row two pairs the far-side neighbour's chiffre3g with this tile's chiffre1d (8)
            ' under the same operation rules; for example, operation 2 with chiffre3g 3 gives 8 -
            ' 3.
            If (trd1 = 1) Then
                If (operation = 1) Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower neighbour's chiffre4h with chiffre1b (2); for example,
            ' operation 4 with chiffre4h 6 reads 6 : 2.
            If (trh1 = 1) Then
                If (operation = 1) Then
                    seul.chiffre5.Text = chiffre4h
                    seul.chiffre6.Text = chiffre1b
                    seul.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4h > chiffre1b) Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                    Else
                        seul.chiffre5.Text = chiffre1b
                        seul.chiffre6.Text = chiffre4h
                    End If
                    seul.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                    Else
                        seul.chiffre5.Text = chiffre1b
                        seul.chiffre6.Text = chiffre4h
                    End If
                    seul.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre4h > chiffre1b) Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                    Else
                        seul.chiffre5.Text = chiffre1b
                        seul.chiffre6.Text = chiffre4h
                    End If
                    seul.signe3.Text = ":"
                End If

            End If
            ' A row with no matched neighbour is filled with / and its result box is disabled.
            ' This way, values left in chiffre3g or chiffre4h from earlier drops are never
            ' displayed.
            If (trd1 = 0) Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = False
            End If
            If (trh1 = 0) Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = False
            End If
            ' total stays enabled when at least one of rows two and three is present; with only
            ' the anchor row, it is blanked as well.
            If (trd1 = 0 And trh1 = 0) Then
                seul.total.Text = "/"
                seul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown row gets a label of nombrechiffre followed by
            ' x; for example, 3 becomes 3 x. The m labels of blanked rows are left untouched.
            If (chiffremultiple = 1) Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"
                If (trd1 = 1) Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If (trh1 = 1) Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, run only when no right-of anchor was found. It uses the same anchor
        ' rules, but the target spot is 30 pixels left of the anchor, and the anchor's g key must
        ' give couleur 1 or 4.
        If (trg1 = 0) Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100 gives a target Left of 70. A
                                ' release at Left 62 (difference -8) snaps, while one at Left 58
                                ' (difference -12) does not.
                                If (triangle49_5.Top - ctrl.Top <= 10 And triangle49_5.Top - ctrl.Top >= -10 And triangle49_5.Left - (ctrl.Left - 30) <= 10 And triangle49_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes row one's left operand in this attempt
                                        ' and is paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle49_5.Top = ctrl.Top
                                        ' Snapping exactly 30 pixels left keeps the equality tests
                                        ' below aligned. For example, an anchor at Left 100 puts
                                        ' the tile at Left 70, and the far-side neighbour must
                                        ' then be at Left 40.
                                        triangle49_5.Left = ctrl.Left - 30
                                        triangle49_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Far-side neighbour for the left-of case: exactly 30 pixels further left at the same
            ' Top, checked through its d key with couleur 3 or 4; a match gives chiffre3d and sets
            ' trd2.
            If (trg2 = 1) Then      '  trous à droite
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Below-neighbour check, the same as in the first attempt: Top exactly 53 greater, h
            ' key, couleur 1 to 4, with the result in chiffre4h and trh2.
            If (trg2 = 1) Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle49_5.Top + 53 = ctrl3.Top And triangle49_5.Left = ctrl3.Left) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same occupancy check as before, now against the left-of position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5") Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Dialog for the left-of case. Row one pairs chiffre2g with chiffre1d, row two
            ' chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b; the operation
            ' rules and blanking match the first attempt.
            If (trg2 = 1) Then
                Dim seul As New calculseul
                seul.Show()
                If (operation = 1) Then
                    seul.chiffre1.Text = chiffre2g
                    seul.chiffre2.Text = chiffre1d
                    seul.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2g > chiffre1d) Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = ":"
                End If
                If (trd2 = 1) Then
                    If (operation = 1) Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If
                If (trh2 = 1) Then
                    If (operation = 1) Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                        seul.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            seul.chiffre5.Text = chiffre4h
                            seul.chiffre6.Text = chiffre1b
                        Else
                            seul.chiffre5.Text = chiffre1b
                            seul.chiffre6.Text = chiffre4h
                        End If
                        seul.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            seul.chiffre5.Text = chiffre4h
                            seul.chiffre6.Text = chiffre1b
                        Else
                            seul.chiffre5.Text = chiffre1b
                            seul.chiffre6.Text = chiffre4h
                        End If
                        seul.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            seul.chiffre5.Text = chiffre4h
                            seul.chiffre6.Text = chiffre1b
                        Else
                            seul.chiffre5.Text = chiffre1b
                            seul.chiffre6.Text = chiffre4h
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                If (trd2 = 0) Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = False
                End If
                If (trh2 = 0) Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) Then
                    seul.total.Text = "/"
                    seul.total.Enabled = False
                End If

                If (chiffremultiple = 1) Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"
                    If (trd2 = 1) Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh2 = 1) Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If

                End If


        End If
        ' Third attempt, run only when neither side snapped: the anchor's h key is tested, and any
        ' couleur from 1 to 4 is accepted.
        If (trg1 = 0 And trg2 = 0) Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If (ctrl.Name = triangle) Then
                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred on the spot 53 pixels above the anchor at
                                ' the same Left. Example: an anchor at Top 300, Left 100 gives a
                                ' target of Top 247; a release at Top 250, Left 104 computes 250 -
                                ' 300 + 53 = 3 and 4, both inside, so the tile snaps to Top 247,
                                ' Left 100.
                                If (triangle49_5.Top - ctrl.Top + 53 <= 10 And triangle49_5.Top - ctrl.Top + 53 >= -10 And triangle49_5.Left - ctrl.Left <= 10 And triangle49_5.Left - ctrl.Left >= -10) Then
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snapping to exactly Top - 53 lets the neighbour scans
                                        ' below use exact equality.
                                        triangle49_5.Top = ctrl.Top - 53
                                        triangle49_5.Left = ctrl.Left
                                        triangle49_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_5.Top = triangle49_2.Top
                                        triangle49_5.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour 30 pixels to the left at the same Top, tested on its d key with couleur 3
            ' or 4; a match stores chiffre3d and sets trd3.
            If (trg3 = 1) Then      '  trous à droite
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a tile snapped at Left 100 needs this neighbour
                                    ' at Left 70.
                                    If (triangle49_5.Left - 30 = ctrl2.Left And triangle49_5.Top = ctrl2.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour 30 pixels to the right, tested on its g key with couleur 1 or 4. A match
            ' stores chiffre3g and sets trd3, the same flag as the left-side check.
            If (trg3 = 1) Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For example, a tile snapped at Left 100 needs this neighbour
                                    ' at Left 130.
                                    If (triangle49_5.Left + 30 = ctrl3.Left And triangle49_5.Top = ctrl3.Top) Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_5.Top = triangle49_2.Top
                                            triangle49_5.Left = triangle49_2.Left
                                            triangle49_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same occupancy check, now against the position above the anchor.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If (ctrl4.Name = triangle4) Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle49_5.Top = ctrl4.Top And triangle49_5.Left = ctrl4.Left And ctrl4.Name <> "triangle49_5") Then
                                    triangle49_5.Enabled = True
                                    triangle49_5.Top = triangle49_2.Top
                                    triangle49_5.Left = triangle49_2.Left
                                    triangle49_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Dialog for the above case: row one pairs chiffre2h with chiffre1b, and row two,
            ' shown when trd3 is set, pairs chiffre3d with chiffre1g.
            If (trg3 = 1) Then
                Dim seul As New calculseul
                seul.Show()
                If (operation = 1) Then
                    seul.chiffre1.Text = chiffre2h
                    seul.chiffre2.Text = chiffre1b
                    seul.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    ' For example, operation 2 with chiffre2h 1 and chiffre1b 2 takes the else
                    ' branch and reads 2 - 1.
                    If (chiffre2h > chiffre1b) Then
                        seul.chiffre1.Text = chiffre2h
                        seul.chiffre2.Text = chiffre1b
                    Else
                        seul.chiffre1.Text = chiffre1b
                        seul.chiffre2.Text = chiffre2h
                    End If
                    seul.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If (mul = 1) Then
                        seul.chiffre1.Text = chiffre2h
                        seul.chiffre2.Text = chiffre1b
                    Else
                        seul.chiffre1.Text = chiffre1b
                        seul.chiffre2.Text = chiffre2h
                    End If
                    seul.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2h > chiffre1b) Then
                        seul.chiffre1.Text = chiffre2h
                        seul.chiffre2.Text = chiffre1b
                    Else
                        seul.chiffre1.Text = chiffre1b
                        seul.chiffre2.Text = chiffre2h
                    End If
                    seul.signe1.Text = ":"
                End If
                If (trd3 = 1) Then
                    If (operation = 1) Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If
                If (trh3 = 1) Then
                    If (operation = 1) Then
                        seul.chiffre5.Text = chiffre4h
                        seul.chiffre6.Text = chiffre1b
                        seul.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            seul.chiffre5.Text = chiffre4h
                            seul.chiffre6.Text = chiffre1b
                        Else
                            seul.chiffre5.Text = chiffre1b
                            seul.chiffre6.Text = chiffre4h
                        End If
                        seul.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If (mul = 1) Then
                            seul.chiffre5.Text = chiffre4h
                            seul.chiffre6.Text = chiffre1b
                        Else
                            seul.chiffre5.Text = chiffre1b
                            seul.chiffre6.Text = chiffre4h
                        End If
                        seul.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            seul.chiffre5.Text = chiffre4h
                            seul.chiffre6.Text = chiffre1b
                        Else
                            seul.chiffre5.Text = chiffre1b
                            seul.chiffre6.Text = chiffre4h
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                If (trd3 = 0) Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = False
                End If
                ' This attempt runs no below-neighbour search, so trh3 keeps the 0 from the reset,
                ' and row three is filled with / here.
                If (trh3 = 0) Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = False
                End If
                If (trd3 = 0 And trh3 = 0) Then
                    seul.total.Text = "/"
                    seul.total.Enabled = False
                End If

                ' Same label rule as the other dialogs, applied to the rows this attempt shows.
                If (chiffremultiple = 1) Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"
                    If (trd3 = 1) Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh3 = 1) Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' The counter goes up by one per accepted drop. Reaching this line with a trg flag set
        ' means every neighbour and occupancy check passed, because each rejection exits earlier.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any attempt, so the tile goes back to triangle49_2's position and
        ' stays enabled.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle49_5.Top = triangle49_2.Top
            triangle49_5.Left = triangle49_2.Left

        End If
    End Sub

End Class
