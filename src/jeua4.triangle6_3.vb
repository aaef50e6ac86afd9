' Handles the release of the draggable piece triangle6_3 on Panel1. A right-button release swaps
' it for triangle6_4; any other release tries to snap it beside a piece that is already placed.
' Three placements are tried in turn, each only if the earlier ones found no anchor: to the right
' of a placed piece, to its left, then above it. Each placement checks colour codes on the
' touching sides, looks for more neighbours and rejects an occupied spot. Every failed colour or
' overlap check sends the piece back to triangle6_2's position and ends the handler. Each accepted
' placement opens a new calculseul window filled by the shared operation value and raises the
' shared counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button codes come from the TransPicture control's event arguments. The right button is
    ''' tested first, so a right-button release only swaps the piece and never reaches the placement
    ''' search.
    ''' </summary>
    Private Sub triangle6_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_3.MouseUpEvent
        ' Code 2 is the right button. This piece is hidden, and triangle6_4 is shown and raised
        ' above the other controls. No coordinates are copied across, so triangle6_4 stays
        ' wherever it already was.
        If e.button = 2 Then
            triangle6_3.Visible = False
            triangle6_4.Visible = True
            triangle6_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Button code 1 is the left button. Releasing it ends the drag. The placement search
            ' below runs for any button but the right one.
            _mouseDown = False
        End If
        ' There is one exercise window per placement mode. At most one is created per release,
        ' because modes two and three run only when the earlier modes left their flags at 0.
        Dim sunim As calculseul
        Dim sunim2 As calculseul
        Dim sunim3 As calculseul
        ' None of these nine flags is declared in this handler, so each keeps its value from the
        ' previous release. Clearing them first stops a stale 1 from skipping a mode or filling
        ' rows in a window. The trailing digit names the mode that sets the flag: 1 snaps 30 px
        ' right of an anchor, 2 snaps 30 px left, 3 snaps 53 px above.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's three sides. Each is paired with the number
        ' read from a neighbour's touching side when a window is filled. For example, 5 goes with
        ' chiffre2d or chiffre3d, and the two 8s go with chiffre3g or chiffre2g and with chiffre4h
        ' or chiffre2h.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 8

        ' Anchors are found by name: a runs from 1 to 61 and b takes 2, 4 and 6, building names
        ' such as triangle12_4 that are then matched against Panel1's controls. Odd suffixes are
        ' never anchors, which also keeps triangle6_3 out of its own search.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a piece already dropped into place. The anchor
                        ' must also sit above socle1 by at least one triangle height. With
                        ' socle1.Top = 500 and triangle1_1.Height = 50, only anchors with Top
                        ' below 450 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 drops the eight-letter prefix
                            ' "triangle", so triangle12_4 gives "coul12_4d". A length of 12
                            ' exceeds every suffix built here, so the whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, with couleur1 set just
                            ' above. couleur1 must therefore be assigned before every call.
                            couleur_triangle()
                            ' This is the snap test: a 10 px tolerance on both axes around the
                            ' spot 30 px right of the anchor. Say the anchor is at Left 110, Top
                            ' 100 and the piece drops at Left 142, Top 98. Then 142 - 140 = 2 and
                            ' 98 - 100 = -2, both in range, so the piece snaps to Left 140, Top
                            ' 100.
                            If (triangle6_3.Top - ctrl.Top <= 10 And triangle6_3.Top - ctrl.Top >= -10) And (triangle6_3.Left - (ctrl.Left + 30) <= 10 And triangle6_3.Left - (ctrl.Left + 30) >= -10) Then

                                ' Here the anchor's side must have code 1 or 4. The neighbour
                                ' checks accept 2 or 4 and 3 or 4, so code 4 fits every side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, so the neighbour and
                                    ' overlap checks below can compare with = instead of a
                                    ' tolerance. Disabling the piece marks it as placed, the same
                                    ' state the anchor search looks for.
                                    triangle6_3.Top = ctrl.Top
                                    triangle6_3.Left = ctrl.Left + 30
                                    triangle6_3.Enabled = False
                                    ' The loops keep running after a match. If another anchor
                                    ' later in the scan is also in range, the piece is snapped
                                    ' again to it and chiffre2d is overwritten.
                                    trg1 = 1
                                Else
                                    ' With a rejected colour the piece goes back to triangle6_2's
                                    ' position. Enabled is not reset in this branch, unlike the
                                    ' neighbour checks below, which run after a snap has disabled
                                    ' the piece.
                                    triangle6_3.Top = triangle6_2.Top
                                    triangle6_3.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This second pass runs only after a snap. It looks for a placed piece touching this one's
        ' right side: exactly 30 px further right at the same Top, with left-side colour 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2

                    ' The name scan matches the anchor search but drops the height limit against
                    ' socle1, so neighbours resting low still count.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because both pieces were snapped to exact
                                ' spots. A piece 1 px off is ignored as a neighbour rather than
                                ' rejected.
                                If triangle6_3.Left + 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour clash with a neighbour undoes the placement.
                                        ' The piece returns to triangle6_2's spot and is enabled
                                        ' again, since the snap above disabled it. trg1 is still
                                        ' 1, but the handler exits before it is read.
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        triangle6_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This third pass looks for a placed piece exactly 53 px lower at the same Left, touching
        ' this piece's bottom. Its code must be 3 or 4, and its number goes into chiffre4h for row
        ' 3.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle6_3.Top + 53 = ctrl3.Top And triangle6_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        triangle6_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check covers suffixes 1, 3 and 5: a placed piece at exactly the same Top and
        ' Left means the spot is taken. With h = 6 and i = 3 the name is triangle6_3 itself, which
        ' is disabled after a snap, so the name test excludes it. The check runs even when nothing
        ' snapped.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                triangle6_3.Enabled = True
                                triangle6_3.Top = triangle6_2.Top
                                triangle6_3.Left = triangle6_2.Left
                                triangle6_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' From here the window for mode 1 is built. Row 1 pairs the anchor's number with this
        ' piece's left-side number. Rows 2 and 3 are filled only when the matching neighbour was
        ' found.
        If trg1 = 1 Then
            sunim = New calculseul
            sunim.Show()
            ' operation selects the operator. A value outside 1 to 4 leaves chiffre1, chiffre2 and
            ' signe1 as the new window has them.
            If operation = 1 Then 'addition

                sunim.chiffre1.Text = chiffre2d
                sunim.chiffre2.Text = chiffre1g
                sunim.signe1.Text = "+"

            ElseIf operation = 2 Then 'soustraction
                ' For subtraction, whichever value compares greater with > goes first. With
                ' chiffre2d = 3 and chiffre1g = 5 the test fails, so the row reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    sunim.chiffre1.Text = chiffre2d
                    sunim.chiffre2.Text = chiffre1g
                Else
                    sunim.chiffre1.Text = chiffre1g
                    sunim.chiffre2.Text = chiffre2d
                End If
                sunim.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3). Int turns that into 1 or 2, so each order of the two factors is picked
                ' with about even chance. Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    sunim.chiffre1.Text = chiffre2d
                    sunim.chiffre2.Text = chiffre1g
                Else
                    sunim.chiffre1.Text = chiffre1g
                    sunim.chiffre2.Text = chiffre2d
                End If
                sunim.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Division also puts the greater value first, as the dividend. With 8 and 4 the
                ' row reads 8 : 4.
                If chiffre2d > chiffre1g Then
                    sunim.chiffre1.Text = chiffre2d
                    sunim.chiffre2.Text = chiffre1g
                Else
                    sunim.chiffre1.Text = chiffre1g
                    sunim.chiffre2.Text = chiffre2d
                End If
                sunim.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's number chiffre3g with this piece's right-side
            ' number chiffre1d, using the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then 'addition

                    sunim.chiffre3.Text = chiffre3g
                    sunim.chiffre4.Text = chiffre1d
                    sunim.signe2.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        sunim.chiffre3.Text = chiffre3g
                        sunim.chiffre4.Text = chiffre1d
                    Else
                        sunim.chiffre3.Text = chiffre1d
                        sunim.chiffre4.Text = chiffre3g
                    End If
                    sunim.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        sunim.chiffre3.Text = chiffre3g
                        sunim.chiffre4.Text = chiffre1d
                    Else
                        sunim.chiffre3.Text = chiffre1d
                        sunim.chiffre4.Text = chiffre3g
                    End If
                    sunim.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        sunim.chiffre3.Text = chiffre3g
                        sunim.chiffre4.Text = chiffre1d
                    Else
                        sunim.chiffre3.Text = chiffre1d
                        sunim.chiffre4.Text = chiffre3g
                    End If
                    sunim.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's number chiffre4h with this piece's bottom number
            ' chiffre1b, again with the same operator rules.
            If trh1 = 1 Then
                If operation = 1 Then 'addition

                    sunim.chiffre5.Text = chiffre4h
                    sunim.chiffre6.Text = chiffre1b
                    sunim.signe3.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre4h > chiffre1b Then
                        sunim.chiffre5.Text = chiffre4h
                        sunim.chiffre6.Text = chiffre1b
                    Else
                        sunim.chiffre5.Text = chiffre1b
                        sunim.chiffre6.Text = chiffre4h
                    End If
                    sunim.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        sunim.chiffre5.Text = chiffre4h
                        sunim.chiffre6.Text = chiffre1b
                    Else
                        sunim.chiffre5.Text = chiffre1b
                        sunim.chiffre6.Text = chiffre4h
                    End If
                    sunim.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        sunim.chiffre5.Text = chiffre4h
                        sunim.chiffre6.Text = chiffre1b
                    Else
                        sunim.chiffre5.Text = chiffre1b
                        sunim.chiffre6.Text = chiffre4h
                    End If
                    sunim.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both numbers and in the answer box. The
            ' answer box is also disabled so it cannot be filled in.
            If trd1 = 0 Then
                sunim.chiffre3.Text = "/"
                sunim.chiffre4.Text = "/"
                sunim.resultat2.Text = "/"
                sunim.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                sunim.chiffre5.Text = "/"
                sunim.chiffre6.Text = "/"
                sunim.resultat3.Text = "/"
                sunim.resultat3.Enabled = False
            End If
            ' The total box is blanked only when both extra rows are missing. With a single
            ' neighbour it stays open.
            If trd1 = 0 And trh1 = 0 Then
                sunim.total.Text = "/"
                sunim.total.Enabled = False
            End If
            ' When chiffremultiple is 1, labels m1 and m2 show nombrechiffre followed by " x", so
            ' a value of 3 gives "3 x". Labels m3 to m6 are set only for rows that were actually
            ' filled.
            If chiffremultiple = 1 Then
                sunim.m1.Text = nombrechiffre & " x"
                sunim.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    sunim.m3.Text = nombrechiffre & " x"
                    sunim.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    sunim.m5.Text = nombrechiffre & " x"
                    sunim.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode 2 is tried only when mode 1 found no anchor. The target spot is 30 px left of a
        ' placed piece whose left-side colour must be 2 or 4. That piece's number becomes
        ' chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Say the anchor is at Left 200, Top 100 and the piece drops at
                                ' Left 165, Top 106. Then 165 - 170 = -5 and 106 - 100 = 6, both
                                ' in range, so the piece snaps to Left 170, Top 100.
                                If (triangle6_3.Top - ctrl.Top <= 10 And triangle6_3.Top - ctrl.Top >= -10) And (triangle6_3.Left - (ctrl.Left - 30) <= 10 And triangle6_3.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_3.Top = ctrl.Top
                                        triangle6_3.Left = ctrl.Left - 30
                                        triangle6_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and is never cleared in
                                        ' this handler. Once set, it stays 1 on later releases.
                                        gauche = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the further neighbour in mode 2: a placed piece exactly 30 px left of the
            ' snapped spot. Its right-side colour must be 1 or 4, and its number goes into
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_3.Left - 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower neighbour in mode 2 follows the same rule as in mode 1: 53 px below, code
            ' 3 or 4, number into chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle6_3.Top + 53 = ctrl3.Top And triangle6_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as in mode 1, now applied to the spot chosen in mode
            ' 2.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                    triangle6_3.Enabled = True
                                    triangle6_3.Top = triangle6_2.Top
                                    triangle6_3.Left = triangle6_2.Left
                                    triangle6_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The mode 2 window pairs chiffre2g with this piece's right-side number chiffre1d in
            ' row 1. Row 2 pairs the far-left neighbour's chiffre3d with chiffre1g, and row 3 is
            ' built as in mode 1.
            If trg2 = 1 Then
                sunim2 = New calculseul
                sunim2.Show()
                If operation = 1 Then 'addition

                    sunim2.chiffre1.Text = chiffre2g
                    sunim2.chiffre2.Text = chiffre1d
                    sunim2.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre2g > chiffre1d Then
                        sunim2.chiffre1.Text = chiffre2g
                        sunim2.chiffre2.Text = chiffre1d
                    Else
                        sunim2.chiffre1.Text = chiffre1d
                        sunim2.chiffre2.Text = chiffre2g
                    End If
                    sunim2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        sunim2.chiffre1.Text = chiffre2g
                        sunim2.chiffre2.Text = chiffre1d
                    Else
                        sunim2.chiffre1.Text = chiffre1d
                        sunim2.chiffre2.Text = chiffre2g
                    End If
                    sunim2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        sunim2.chiffre1.Text = chiffre2g
                        sunim2.chiffre2.Text = chiffre1d
                    Else
                        sunim2.chiffre1.Text = chiffre1d
                        sunim2.chiffre2.Text = chiffre2g
                    End If
                    sunim2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then 'addition

                        sunim2.chiffre3.Text = chiffre3d
                        sunim2.chiffre4.Text = chiffre1g
                        sunim2.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            sunim2.chiffre3.Text = chiffre3d
                            sunim2.chiffre4.Text = chiffre1g
                        Else
                            sunim2.chiffre3.Text = chiffre1g
                            sunim2.chiffre4.Text = chiffre3d
                        End If
                        sunim2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            sunim2.chiffre3.Text = chiffre3d
                            sunim2.chiffre4.Text = chiffre1g
                        Else
                            sunim2.chiffre3.Text = chiffre1g
                            sunim2.chiffre4.Text = chiffre3d
                        End If
                        sunim2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            sunim2.chiffre3.Text = chiffre3d
                            sunim2.chiffre4.Text = chiffre1g
                        Else
                            sunim2.chiffre3.Text = chiffre1g
                            sunim2.chiffre4.Text = chiffre3d
                        End If
                        sunim2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then 'addition

                        sunim2.chiffre5.Text = chiffre4h
                        sunim2.chiffre6.Text = chiffre1b
                        sunim2.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            sunim2.chiffre5.Text = chiffre4h
                            sunim2.chiffre6.Text = chiffre1b
                        Else
                            sunim2.chiffre5.Text = chiffre1b
                            sunim2.chiffre6.Text = chiffre4h
                        End If
                        sunim2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            sunim2.chiffre5.Text = chiffre4h
                            sunim2.chiffre6.Text = chiffre1b
                        Else
                            sunim2.chiffre5.Text = chiffre1b
                            sunim2.chiffre6.Text = chiffre4h
                        End If
                        sunim2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            sunim2.chiffre5.Text = chiffre4h
                            sunim2.chiffre6.Text = chiffre1b
                        Else
                            sunim2.chiffre5.Text = chiffre1b
                            sunim2.chiffre6.Text = chiffre4h
                        End If
                        sunim2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    sunim2.chiffre3.Text = "/"
                    sunim2.chiffre4.Text = "/"
                    sunim2.resultat2.Text = "/"
                    sunim2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    sunim2.chiffre5.Text = "/"
                    sunim2.chiffre6.Text = "/"
                    sunim2.resultat3.Text = "/"
                    sunim2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    sunim2.total.Text = "/"
                    sunim2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    sunim2.m1.Text = nombrechiffre & " x"
                    sunim2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        sunim2.m3.Text = nombrechiffre & " x"
                        sunim2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        sunim2.m5.Text = nombrechiffre & " x"
                        sunim2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Mode 3 is tried only when modes 1 and 2 found no anchor. The piece goes 53 px above a
        ' placed piece whose code must be 3 or 4. That piece's number goes into chiffre2h and is
        ' later paired with chiffre1b.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test is piece.Top - (anchor.Top - 53) within ±10 on the
                                ' vertical axis. Say the anchor is at Top 300, Left 120 and the
                                ' piece drops at Top 251, Left 124. Then 251 - 300 + 53 = 4 and
                                ' 124 - 120 = 4, so the piece snaps to Top 247, Left 120.
                                If (triangle6_3.Top - ctrl.Top + 53 <= 10 And triangle6_3.Top - ctrl.Top + 53 >= -10) And (triangle6_3.Left - ctrl.Left <= 10 And triangle6_3.Left - ctrl.Left >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle6_3.Top = ctrl.Top - 53
                                        triangle6_3.Left = ctrl.Left
                                        triangle6_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle6_3.Top = triangle6_2.Top
                                        triangle6_3.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This is the left-hand neighbour in mode 3: exactly 30 px to the left, with code 1 or
            ' 4. Its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle6_3.Left - 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the right-hand neighbour in mode 3: exactly 30 px to the right, with code 2
            ' or 4. It raises the same flag trd3 as the left-hand check, so either side alone
            ' enables row 2.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle6_3.Left + 30 = ctrl3.Left And triangle6_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_3.Top = triangle6_2.Top
                                            triangle6_3.Left = triangle6_2.Left
                                            triangle6_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the overlap check again, now against the spot chosen in mode 3.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                    triangle6_3.Enabled = True
                                    triangle6_3.Top = triangle6_2.Top
                                    triangle6_3.Left = triangle6_2.Left
                                    triangle6_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The mode 3 window pairs chiffre2h with this piece's bottom number chiffre1b in row
            ' 1. When trd3 is set, row 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                sunim3 = New calculseul
                sunim3.Show()
                If operation = 1 Then 'addition

                    sunim3.chiffre1.Text = chiffre2h
                    sunim3.chiffre2.Text = chiffre1b
                    sunim3.signe1.Text = "+"

                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then
                        sunim3.chiffre1.Text = chiffre2h
                        sunim3.chiffre2.Text = chiffre1b
                    Else
                        sunim3.chiffre1.Text = chiffre1b
                        sunim3.chiffre2.Text = chiffre2h
                    End If
                    sunim3.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        sunim3.chiffre1.Text = chiffre2h
                        sunim3.chiffre2.Text = chiffre1b
                    Else
                        sunim3.chiffre1.Text = chiffre1b
                        sunim3.chiffre2.Text = chiffre2h
                    End If
                    sunim3.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        sunim3.chiffre1.Text = chiffre2h
                        sunim3.chiffre2.Text = chiffre1b
                    Else
                        sunim3.chiffre1.Text = chiffre1b
                        sunim3.chiffre2.Text = chiffre2h
                    End If
                    sunim3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then 'addition

                        sunim3.chiffre3.Text = chiffre3d
                        sunim3.chiffre4.Text = chiffre1g
                        sunim3.signe2.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            sunim3.chiffre3.Text = chiffre3d
                            sunim3.chiffre4.Text = chiffre1g
                        Else
                            sunim3.chiffre3.Text = chiffre1g
                            sunim3.chiffre4.Text = chiffre3d
                        End If
                        sunim3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            sunim3.chiffre3.Text = chiffre3d
                            sunim3.chiffre4.Text = chiffre1g
                        Else
                            sunim3.chiffre3.Text = chiffre1g
                            sunim3.chiffre4.Text = chiffre3d
                        End If
                        sunim3.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            sunim3.chiffre3.Text = chiffre3d
                            sunim3.chiffre4.Text = chiffre1g
                        Else
                            sunim3.chiffre3.Text = chiffre1g
                            sunim3.chiffre4.Text = chiffre3d
                        End If
                        sunim3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then 'addition

                        sunim3.chiffre5.Text = chiffre4h
                        sunim3.chiffre6.Text = chiffre1b
                        sunim3.signe3.Text = "+"

                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            sunim3.chiffre5.Text = chiffre4h
                            sunim3.chiffre6.Text = chiffre1b
                        Else
                            sunim3.chiffre5.Text = chiffre1b
                            sunim3.chiffre6.Text = chiffre4h
                        End If
                        sunim3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            sunim3.chiffre5.Text = chiffre4h
                            sunim3.chiffre6.Text = chiffre1b
                        Else
                            sunim3.chiffre5.Text = chiffre1b
                            sunim3.chiffre6.Text = chiffre4h
                        End If
                        sunim3.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            sunim3.chiffre5.Text = chiffre4h
                            sunim3.chiffre6.Text = chiffre1b
                        Else
                            sunim3.chiffre5.Text = chiffre1b
                            sunim3.chiffre6.Text = chiffre4h
                        End If
                        sunim3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    sunim3.chiffre3.Text = "/"
                    sunim3.chiffre4.Text = "/"
                    sunim3.resultat2.Text = "/"
                    sunim3.resultat2.Enabled = False
                End If
                ' trh3 is cleared at the top and no step in mode 3 sets it. In this mode,
                ' therefore, row 3 is always blanked with "/" and its answer box disabled.
                If trh3 = 0 Then
                    sunim3.chiffre5.Text = "/"
                    sunim3.chiffre6.Text = "/"
                    sunim3.resultat3.Text = "/"
                    sunim3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    sunim3.total.Text = "/"
                    sunim3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    sunim3.m1.Text = nombrechiffre & " x"
                    sunim3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        sunim3.m3.Text = nombrechiffre & " x"
                        sunim3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        sunim3.m5.Text = nombrechiffre & " x"
                        sunim3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' When no mode found an anchor, the piece returns to triangle6_2's spot. It is still
        ' enabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_3.Top = triangle6_2.Top
            triangle6_3.Left = triangle6_2.Left
        End If

        ' Each release that ends in a placement adds one to the shared counter shown in compteur.
        ' Rejected releases exit earlier and never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
