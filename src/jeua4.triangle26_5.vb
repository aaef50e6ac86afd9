' Handles the release of triangle26_5 on Panel1. It tries to snap the piece next to an already
' placed piece (a disabled control), checks that the touching edges have compatible colours and,
' on success, opens a calculseul window with one arithmetic exercise per touching edge. Three
' placement attempts run in turn: piece to the right of an anchor, then to its left, then above
' it. Each later attempt runs only if the earlier ones found nothing, as recorded in the shared
' flags trg1 to trh3. Every colour test sets couleur1, calls couleur_triangle and then reads
' couleur, and every number lookup sets chiffre, calls chiffrage and then reads chiffred, chiffreg
' or chiffreh, so each trio must stay in that order. A rejection puts the piece back at
' triangle26_2's position and leaves at once, while a success increments the counter shown in
' compteur.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Only button code 2 is handled apart from the rest. Any other release, left or not, falls
    ''' through to the snap logic, so the piece is always tested for placement unless it was
    ''' swapped.
    ''' </summary>
    Private Sub triangle26_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_5.MouseUpEvent

        ' The right button (code 2) swaps to triangle26_6 and brings it to the front. The snap logic
        ' below does not run on triangle26_5 after a right release.
        If e.button = 2 Then
            triangle26_5.Visible = False
            triangle26_6.Visible = True
            triangle26_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then

            ' The drag flag is cleared only for the left button, yet the placement code below runs
            ' for every non-right button value.
            _mouseDown = False


        End If


        ' All nine flags start at 0 on every release. trgN records that attempt N found an anchor,
        ' and trdN and trhN record that the side and vertical neighbours of that attempt matched.
        ' Together they decide which rows of the calculseul window get numbers and which get "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge numbers. Attempt 1 pairs 5 with the anchor's d number,
        ' attempt 2 pairs 4 with the anchor's g number, and 8 is paired with the h numbers of the
        ' vertical neighbour or the attempt-3 anchor.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 8

        'supprimer les triangle completés


        For a = 1 To 61 Step 1
            ' Only even suffixes 2, 4 and 6 are tried, giving 61 × 3 = 183 candidate names. Each
            ' name triggers a full pass over Panel1.Controls, so this scan costs 183 passes per
            ' release.
            For b = 2 To 6 Step 2

                '  triangle trg1
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Only disabled controls are treated as placed. Placed pieces at or below
                        ' the line one triangle1_1 height above socle1 never serve as anchors
                        ' here, although the neighbour and overlap scans further down apply no
                        ' such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                            ' "triangle" is 8 characters long, so Mid from position 9 yields the
                            ' rest of the name, and the length of 12 exceeds any suffix. For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before this call because couleur is tested
                            ' right after it.
                            couleur_triangle()


                            ' Tolerance window of ±10 px around the spot 30 px right of the
                            ' anchor. Example: anchor at Top 100, Left 200, drop at Top 106, Left
                            ' 223 gives 106 - 100 = 6 and 223 - 230 = -7, both within range, so
                            ' the piece snaps to Top 100, Left 230.
                            If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And triangle26_5.Left - (ctrl.Left + 30) <= 10 And triangle26_5.Left - (ctrl.Left + 30) >= -10 Then


                                ' For the anchor's d edge only couleur 3 or 4 is accepted. Across
                                ' this handler, 4 is accepted on every edge, while 1 goes with g,
                                ' 2 with h and 3 with d.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre gets the same key as couleur1, and chiffrage must
                                    ' run before chiffred is read.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The snap uses the exact anchor offsets so that the equality
                                    ' tests in the neighbour scans can match whole pixels.
                                    triangle26_5.Top = ctrl.Top
                                    triangle26_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans look for in other pieces.
                                    triangle26_5.Enabled = False

                                    ' The loops keep going after a match, so later names are
                                    ' compared against the already snapped position.
                                    trg1 = 1

                                Else
                                    ' The piece is within tolerance but the colour is wrong. It
                                    ' returns to triangle26_2's spot and the handler ends before
                                    ' any window or counter change. Enabled is left as it was.
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left
                                    Exit Sub
                                End If


                            End If
                        End If

                    End If

                Next


            Next


        Next
        ' trg1

    
        If trg1 = 1 Then

            ' Runs only after a snap, so the exact-equality test below compares against snapped
            ' coordinates rather than the drop point.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    '  triangle trg1
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then


                                ' The candidate sits on the piece's right, so its g edge is the
                                ' one checked.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: with the piece snapped at Left 230, Top 100, a
                                ' neighbour counts only at exactly Left 260, Top 100.
                                If triangle26_5.Left + 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then

                                    ' On the g edge only couleur 1 or 4 is accepted.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"


                                        chiffrage()

                                        ' chiffre3g later fills row 2 of the window, paired with
                                        ' the piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On rejection the piece is re-enabled, because the snap
                                        ' above disabled it, and it goes home before the handler
                                        ' exits.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next


                Next


            Next

        End If

        ' trh1

        If trg1 = 1 Then
            ' Second neighbour scan after an attempt-1 snap, this time for a piece directly below.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2

                    '  triangle z
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()


                                ' The vertical spacing is 53 px. Example: with the piece at Top
                                ' 100, Left 230, the neighbour must be at exactly Top 153, Left
                                ' 230.
                                If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then

                                    ' On the h edge only couleur 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"


                                        chiffrage()

                                        ' chiffre4h later fills row 3, paired with chiffre1b (8).
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        triangle26_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next


                Next

            Next
        End If

        ' Overlap scan over the odd suffixes 1, 3 and 5. It runs whether or not an attempt
        ' matched, and it finds any placed odd-suffix piece at exactly the piece's own Top and
        ' Left.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test stops triangle26_5, which has an odd suffix itself,
                            ' from matching its own position.
                            If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                ' Any overlap cancels the whole placement, even after a snap, and
                                ' no window opens.
                                triangle26_5.Enabled = True
                                triangle26_5.Top = triangle26_2.Top
                                triangle26_5.Left = triangle26_2.Left

                                triangle26_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If


                Next


            Next
        Next


        ' The exercise window is built only when attempt 1 snapped and no overlap forced an exit.
        If trg1 = 1 Then

            ' A new calculseul form is created and shown before its fields are filled, so each
            ' successful release opens its own window.
            Dim w As New calculseul
            w.Show()

            ' Row 1 pairs the anchor's d number with the piece's g number (5). operation selects
            ' the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":".
            If operation = 1 Then
                w.chiffre1.Text = chiffre2d
                w.chiffre2.Text = chiffre1g
                w.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first. Example: chiffre2d 3 and chiffre1g 5
                ' give "5 - 3" rather than "3 - 5".
                If chiffre2d > chiffre1g Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g

                    w.chiffre2.Text = chiffre2d
                End If
                w.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. That value picks the operand order for multiplication.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d
                End If
                w.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the operands like subtraction, larger number first.
                If chiffre2d > chiffre1g Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g

                    w.chiffre2.Text = chiffre2d
                End If
                w.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right neighbour matched. It pairs that neighbour's g
            ' number with the piece's d number (4).
            If trd1 = 1 Then
                If operation = 1 Then
                    w.chiffre3.Text = chiffre3g
                    w.chiffre4.Text = chiffre1d
                    w.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d

                        w.chiffre4.Text = chiffre3g
                    End If
                    w.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g
                    End If
                    w.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d

                        w.chiffre4.Text = chiffre3g
                    End If
                    w.signe2.Text = ":"
                End If

            End If

            ' Row 3 is filled only when the lower neighbour matched. It pairs its h number with
            ' the piece's b number (8).
            If trh1 = 1 Then
                If operation = 1 Then
                    w.chiffre5.Text = chiffre4h
                    w.chiffre6.Text = chiffre1b
                    w.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                    Else
                        w.chiffre5.Text = chiffre1b

                        w.chiffre6.Text = chiffre4h
                    End If
                    w.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                    Else
                        w.chiffre5.Text = chiffre1b
                        w.chiffre6.Text = chiffre4h
                    End If
                    w.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                    Else
                        w.chiffre5.Text = chiffre1b

                        w.chiffre6.Text = chiffre4h
                    End If
                    w.signe3.Text = ":"
                End If

            End If


            ' Rows without a matched neighbour show "/" and their result box is disabled, so only
            ' real edges are answered.
            If trd1 = 0 Then
                w.chiffre3.Text = "/"
                w.chiffre4.Text = "/"
                w.resultat2.Text = "/"
                w.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                w.chiffre5.Text = "/"
                w.chiffre6.Text = "/"
                w.resultat3.Text = "/"
                w.resultat3.Enabled = False
            End If

            ' With neither neighbour present there is no sum to give, so the total field is
            ' blanked out as well.
            If trd1 = 0 And trh1 = 0 Then
                w.total.Text = "/"
                w.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row also gets a "nombrechiffre x" prefix on
            ' both operands. Rows marked "/" stay without one.
            If chiffremultiple = 1 Then
                w.m1.Text = nombrechiffre & " x"
                w.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    w.m3.Text = nombrechiffre & " x"
                    w.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    w.m5.Text = nombrechiffre & " x"
                    w.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        'trg2

        If trg1 = 0 Then


            ' Attempt 2 runs only when attempt 1 found no anchor. It places the piece 30 px to the
            ' left of an anchor.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    '  triangle trg2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            ' Uses the same anchor height limit as attempt 1.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' The piece sits on the anchor's left, so the anchor's g edge is
                                ' the one checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: anchor at Top 100, Left 200, drop at Left 175 gives 175
                                ' - 170 = 5, so the piece snaps to Left 170, Top 100.
                                If triangle26_5.Top - ctrl.Top <= 10 And triangle26_5.Top - ctrl.Top >= -10 And (triangle26_5.Left - (ctrl.Left - 30) <= 10 And triangle26_5.Left - (ctrl.Left - 30) >= -10) Then


                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' gauche is set only here and is not reset at the top of
                                        ' this handler.
                                        chiffre2g = chiffreg
                                        triangle26_5.Top = ctrl.Top
                                        triangle26_5.Left = ctrl.Left - 30
                                        triangle26_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' Wrong colour within tolerance sends the piece home and
                                        ' ends the handler.
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If

                    Next


                Next

            Next


            '  triangle 2

            If trg2 = 1 Then

                ' Looks for a placed piece immediately left of the snapped piece.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        '  triangle 
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Example: with the piece snapped at Left 170, the neighbour
                                    ' must be at exactly Left 140 with the same Top.
                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            ' d edge of the left neighbour. Its number becomes
                                            ' chiffre3d and is later paired with chiffre1g (5).
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"


                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next


                    Next

                Next

            End If
            '  triangle 3

            If trg2 = 1 Then

                ' Looks for a placed piece 53 px below, exactly as in attempt 1.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        '  triangle 3
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()


                                    If triangle26_5.Top + 53 = ctrl3.Top And triangle26_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            ' Writes the same chiffre4h variable as attempt 1.
                                            ' Only one attempt runs per release, so the value
                                            ' cannot clash.
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            ' The snap disabled the piece, so it is re-enabled
                                            ' before going home.
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If

                            End If

                        Next


                    Next

                Next

            End If
            '   triangle 5

            For h = 1 To 61 Step 1
                ' Same odd-suffix overlap check as after attempt 1, now against the attempt-2
                ' position.
                For i = 1 To 5 Step 2

                    '  triangle 5 
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left

                                    triangle26_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If


                    Next


                Next
            Next
      
            ' Row 1 pairs the anchor's g number with the piece's d number (4), using the same sign
            ' and ordering rules as attempt 1.
            If trg2 = 1 Then

                Dim w As New calculseul
                w.Show()

                If operation = 1 Then
                    w.chiffre1.Text = chiffre2g
                    w.chiffre2.Text = chiffre1d
                    w.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        w.chiffre1.Text = chiffre2g
                        w.chiffre2.Text = chiffre1d
                    Else
                        w.chiffre1.Text = chiffre1d

                        w.chiffre2.Text = chiffre2g
                    End If
                    w.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        w.chiffre1.Text = chiffre2g
                        w.chiffre2.Text = chiffre1d
                    Else
                        w.chiffre1.Text = chiffre1d
                        w.chiffre2.Text = chiffre2g
                    End If
                    w.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        w.chiffre1.Text = chiffre2g
                        w.chiffre2.Text = chiffre1d
                    Else
                        w.chiffre1.Text = chiffre1d

                        w.chiffre2.Text = chiffre2g
                    End If
                    w.signe1.Text = ":"
                End If


                ' Row 2 pairs the left neighbour's d number with the piece's g number (5).
                If trd2 = 1 Then
                    If operation = 1 Then
                        w.chiffre3.Text = chiffre3d
                        w.chiffre4.Text = chiffre1g
                        w.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            w.chiffre3.Text = chiffre3d
                            w.chiffre4.Text = chiffre1g
                        Else
                            w.chiffre3.Text = chiffre1g

                            w.chiffre4.Text = chiffre3d
                        End If
                        w.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            w.chiffre3.Text = chiffre3d
                            w.chiffre4.Text = chiffre1g
                        Else
                            w.chiffre3.Text = chiffre1g
                            w.chiffre4.Text = chiffre3d
                        End If
                        w.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            w.chiffre3.Text = chiffre3d
                            w.chiffre4.Text = chiffre1g
                        Else
                            w.chiffre3.Text = chiffre1g

                            w.chiffre4.Text = chiffre3d
                        End If
                        w.signe2.Text = ":"
                    End If

                End If

                ' Row 3 pairs the lower neighbour's h number with the piece's b number (8).
                If trh2 = 1 Then
                    If operation = 1 Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                        w.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b

                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b
                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b

                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = ":"
                    End If

                End If

                ' Missing neighbours become "/" rows with disabled result boxes, as in attempt 1.
                If trd2 = 0 Then
                    w.chiffre3.Text = "/"
                    w.chiffre4.Text = "/"
                    w.resultat2.Text = "/"
                    w.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    w.chiffre5.Text = "/"
                    w.chiffre6.Text = "/"
                    w.resultat3.Text = "/"
                    w.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    w.total.Text = "/"
                    w.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule as in attempt 1.
                If chiffremultiple = 1 Then
                    w.m1.Text = nombrechiffre & " x"
                    w.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        w.m3.Text = nombrechiffre & " x"
                        w.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        w.m5.Text = nombrechiffre & " x"
                        w.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

    'trg3

        If trg1 = 0 And trg2 = 0 Then


            ' Attempt 3 runs only when neither side attempt matched. It places the piece 53 px
            ' above an anchor.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    '  triangle trg3
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' The anchor lies below the piece, so its h edge is the one
                                ' checked.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()


                                ' Example: anchor at Top 300, Left 200, drop at Top 250, Left 204
                                ' gives 250 - 300 + 53 = 3 and 204 - 200 = 4, both within range,
                                ' so the piece snaps to Top 247, Left 200.
                                If triangle26_5.Top - ctrl.Top + 53 <= 10 And triangle26_5.Top - ctrl.Top + 53 >= -10 And triangle26_5.Left - ctrl.Left <= 10 And triangle26_5.Left - ctrl.Left >= -10 Then


                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' Snaps exactly 53 px above the anchor, matching the
                                        ' spacing used by the vertical neighbour scans.
                                        triangle26_5.Top = ctrl.Top - 53
                                        triangle26_5.Left = ctrl.Left
                                        triangle26_5.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle26_5.Top = triangle26_2.Top
                                        triangle26_5.Left = triangle26_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If

                        End If

                    Next


                Next

            Next


            '  triangle 2

            If trg3 = 1 Then

                ' Looks for a placed piece 30 px to the left of the piece snapped above the
                ' anchor.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        '  triangle 
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle26_5.Left - 30 = ctrl2.Left And triangle26_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"


                                            chiffrage()

                                            ' The left neighbour's d number goes into chiffre3d,
                                            ' which row 2 reads below.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next


                    Next

                Next

            End If
            '  triangle 3

            If trg3 = 1 Then

                ' Looks for a placed piece 30 px to the right. Both this scan and the previous one
                ' raise trd3, so row 2 is shown if either side neighbour matches.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2

                        '  triangle 
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    If triangle26_5.Left + 30 = ctrl3.Left And triangle26_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"


                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' The snap disabled the piece, so it is re-enabled
                                            ' when sent home.
                                            triangle26_5.Top = triangle26_2.Top
                                            triangle26_5.Left = triangle26_2.Left
                                            triangle26_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next


                    Next

                Next

            End If
            '   triangle 5

            For h = 1 To 61 Step 1
                ' Same odd-suffix overlap check, now against the position above the anchor.
                For i = 1 To 5 Step 2

                    '  triangle 5 
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle26_5.Top = ctrl4.Top And triangle26_5.Left = ctrl4.Left And ctrl4.Name <> "triangle26_5" Then
                                    triangle26_5.Enabled = True
                                    triangle26_5.Top = triangle26_2.Top
                                    triangle26_5.Left = triangle26_2.Left

                                    triangle26_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If


                    Next


                Next
            Next

            ' Row 1 pairs the lower anchor's h number with the piece's b number (8).
            If trg3 = 1 Then

                Dim w As New calculseul
                w.Show()


                If operation = 1 Then
                    w.chiffre1.Text = chiffre2h
                    w.chiffre2.Text = chiffre1b
                    w.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        w.chiffre1.Text = chiffre2h
                        w.chiffre2.Text = chiffre1b
                    Else
                        w.chiffre1.Text = chiffre1b

                        w.chiffre2.Text = chiffre2h
                    End If
                    w.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        w.chiffre1.Text = chiffre2h
                        w.chiffre2.Text = chiffre1b
                    Else
                        w.chiffre1.Text = chiffre1b
                        w.chiffre2.Text = chiffre2h
                    End If
                    w.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        w.chiffre1.Text = chiffre2h
                        w.chiffre2.Text = chiffre1b
                    Else
                        w.chiffre1.Text = chiffre1b

                        w.chiffre2.Text = chiffre2h
                    End If
                    w.signe1.Text = ":"
                End If


                ' Row 2 pairs chiffre3d with the piece's g number (5), with the same operand
                ' ordering as the other attempts.
                If trd3 = 1 Then
                    If operation = 1 Then
                        w.chiffre3.Text = chiffre3d
                        w.chiffre4.Text = chiffre1g
                        w.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            w.chiffre3.Text = chiffre3d
                            w.chiffre4.Text = chiffre1g
                        Else
                            w.chiffre3.Text = chiffre1g

                            w.chiffre4.Text = chiffre3d
                        End If
                        w.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            w.chiffre3.Text = chiffre3d
                            w.chiffre4.Text = chiffre1g
                        Else
                            w.chiffre3.Text = chiffre1g
                            w.chiffre4.Text = chiffre3d
                        End If
                        w.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            w.chiffre3.Text = chiffre3d
                            w.chiffre4.Text = chiffre1g
                        Else
                            w.chiffre3.Text = chiffre1g

                            w.chiffre4.Text = chiffre3d
                        End If
                        w.signe2.Text = ":"
                    End If

                End If

                ' trh3 is reset to 0 at the start and no scan in this handler sets it, so after
                ' attempt 3 row 3 takes the "/" path below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                        w.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b

                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b
                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            w.chiffre5.Text = chiffre4h
                            w.chiffre6.Text = chiffre1b
                        Else
                            w.chiffre5.Text = chiffre1b

                            w.chiffre6.Text = chiffre4h
                        End If
                        w.signe3.Text = ":"
                    End If

                End If

                ' As in the other attempts, rows without a neighbour are shown as "/" and
                ' disabled.
                If trd3 = 0 Then
                    w.chiffre3.Text = "/"
                    w.chiffre4.Text = "/"
                    w.resultat2.Text = "/"
                    w.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    w.chiffre5.Text = "/"
                    w.chiffre6.Text = "/"
                    w.resultat3.Text = "/"
                    w.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    w.total.Text = "/"
                    w.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule as the other attempts, limited to
                ' the filled rows.
                If chiffremultiple = 1 Then
                    w.m1.Text = nombrechiffre & " x"
                    w.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        w.m3.Text = nombrechiffre & " x"
                        w.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        w.m5.Text = nombrechiffre & " x"
                        w.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' The counter grows once per successful placement. Paths that exited early never reach
        ' this line, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor was within tolerance in any attempt, so the piece goes back to triangle26_2's
        ' position. Enabled is untouched, since nothing was snapped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_5.Top = triangle26_2.Top
            triangle26_5.Left = triangle26_2.Left
        End If


    End Sub


End Class
