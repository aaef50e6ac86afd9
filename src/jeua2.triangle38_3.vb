' Decides where triangle38_3 lands when a mouse button is released over it, by trying to snap it
' against tiles already placed on Panel1. Placed tiles are the disabled ones named
' "triangle<n>_<even>" that sit above socle1. Three placements are tried in turn: just right of a
' placed tile, then just left of one, then just above one. Each candidate must pass an edge-colour
' test: couleur1 names an edge key, couleur_triangle is called, and the resulting couleur is
' checked. A snapped tile then looks for exact neighbours on its other edges, is refused if it
' lands exactly on another placed tile, and opens a calculseul window with one number pair per
' touching edge. Any refusal, or no match at all, moves the tile to triangle38_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' This handles button release on triangle38_3. The right button hides the tile and brings
    ''' triangle38_4 to the front. A right release does not run the placement checks below.
    ''' </summary>
    Private Sub triangle38_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_3.MouseUpEvent
        ' Button code 2 is the right button here and 1 is the left; these are the only codes the
        ' handler tests.
        If e.button = 2 Then
            triangle38_3.Visible = False
            triangle38_4.Visible = True
            triangle38_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button code that is not 2 skips this
        ' step but still runs the placement logic below.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' The nine flags are shared fields, not locals, so they are reset on every release.
        ' Otherwise a success from an earlier drop would leak into this one. trgN records that
        ' placement N snapped the tile, trdN that a side neighbour matched, and trhN that a
        ' neighbour 53 px below matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixes this tile's own edge numbers: left (g) = 8, right (d) = 9, bottom (b) = 4. Each is
        ' later paired with the number on the touching edge of a neighbour.
        chiffre1g = 8 : chiffre1d = 9
        chiffre1b = 4

        ' First placement: the tile is dropped just to the right of a placed tile. Every name from
        ' triangle1_2 to triangle61_6 with an even suffix is built and matched by name against
        ' each control in Panel1, so each drop scans 183 names times the panel's control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' The name is rebuilt each pass and shared through the triangle field, which later
                ' steps read with Mid.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        'condition proximite triangle disable
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 removes the eight letters of "triangle" and
                            ' keeps the rest, because a length of 12 runs past the end. For
                            ' "triangle12_4" that is "12_4", so couleur1 becomes "coul12_4d", the
                            ' key for that tile's right (d) edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called only after couleur1 has been set, and the
                            ' next test reads couleur. That order must be kept.
                            couleur_triangle()

                            ' Vertical tolerance: the drop is accepted when the two tops differ by
                            ' at most 10 px either way. Example: placed tile Top=100 and dropped
                            ' Top=105 gives a difference of 5, so it passes.
                            If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 Then
                                ' Horizontal tolerance is measured against the slot 30 px to the
                                ' right of the placed tile. Example: placed Left=200 and dropped
                                ' Left=236 gives 236-230=6, so it passes and the tile will snap to
                                ' Left=230.
                                If triangle38_3.Left - (ctrl.Left + 30) <= 10 And triangle38_3.Left - (ctrl.Left + 30) >= -10 Then

                                    ' The right-hand edge of the placed tile must have colour code
                                    ' 2 or 4. Any other code rejects the whole drop, not just this
                                    ' candidate.
                                    If couleur = 2 Or couleur = 4 Then

                                        ' chiffre takes the same edge key so that chiffrage can
                                        ' set chiffred. That value is copied at once into
                                        ' chiffre2d, because chiffred is overwritten by later
                                        ' calls.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                        chiffrage()
                                        chiffre2d = chiffred
                                        ' The tile is snapped to exact coordinates: same Top,
                                        ' Left+30. This exactness is what lets the later neighbour
                                        ' scans use = instead of a tolerance.
                                        triangle38_3.Top = ctrl.Top
                                        triangle38_3.Left = ctrl.Left + 30
                                        ' Disabling the tile marks it as placed, in the same way
                                        ' this code recognises every placed tile. This is also why
                                        ' the overlap scan must skip the tile's own name.
                                        triangle38_3.Enabled = False
                                        trg1 = 1
                                    Else

                                        ' On a colour mismatch the tile goes to triangle38_2's
                                        ' coordinates and the handler ends. In that case no
                                        ' calculation window opens and the counter does not
                                        ' change.
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Once snapped right of a tile, the tile looks for a placed tile exactly 30 px further
        ' right on the same row. Its left (g) edge is the one that touches this tile's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' Only the Enabled test is applied here; the check above socle1 used
                            ' in the first scan is not repeated.
                            If ctrl2.Enabled = False Then
                                ' The left-edge key of the candidate neighbour, for example
                                ' "coul5_2g" for triangle5_2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is used because both positions are grid-aligned
                                ' after snapping. Example: this tile at Left=230 matches a
                                ' neighbour at Left=260 with the same Top.
                                If triangle38_3.Left + 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then

                                    ' The neighbour's left edge must have code 1 or 4. Codes 4
                                    ' appear in all three edge tests, while 1, 2 and 3 each belong
                                    ' to one edge direction.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left number is kept for the second row
                                        ' of the window, paired with this tile's right number
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' A wrong colour against an exact neighbour undoes the
                                        ' snap. The tile is also re-enabled here because it was
                                        ' disabled when it snapped.
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left
                                        triangle38_3.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Looks for a placed tile exactly 53 px below, with the same Left. Its "h" key is tested,
        ' and a match fills the third row of the window.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: this tile at Top=100 matches a tile at Top=153 with an
                                ' equal Left.
                                If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then

                                    ' The lower neighbour's h edge must have code 3 or 4;
                                    ' otherwise the drop is undone.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        ' Same rollback as for the side neighbour: the tile
                                        ' returns to triangle38_2's coordinates and is enabled
                                        ' again.
                                        triangle38_3.Top = triangle38_2.Top
                                        triangle38_3.Left = triangle38_2.Left
                                        triangle38_3.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap check over the odd suffixes 1, 3 and 5. A disabled tile at exactly the same Top
        ' and Left refuses the drop. This scan runs whether or not trg1 was set, so an exact
        ' overlap found here also stops the two later placement attempts.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test is required: triangle38_3 has an odd suffix and was
                            ' disabled when it snapped, so it would otherwise match its own
                            ' coordinates and always be refused.
                            If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then

                                ' Enabled is set both before and after the move, so the tile ends
                                ' enabled either way.
                                triangle38_3.Enabled = True
                                triangle38_3.Top = triangle38_2.Top
                                triangle38_3.Left = triangle38_2.Left
                                triangle38_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful right-hand placement opens a new calculseul window each time; it is created
        ' and shown before its fields are filled.
        If trg1 = 1 Then
            ' Row 1 always pairs the placed tile's right number chiffre2d with this tile's left
            ' number chiffre1g. The operator comes from the shared operation value, which runs
            ' from 1 to 4.
            Dim fenetre As New calculseul
            fenetre.Show()

            ' For addition, the neighbour's number is shown first.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Subtraction and division put the larger number first so the result is not
                ' negative. Example: chiffre2d=5 and chiffre1g=8 shows "8 - 5". On a tie the
                ' tile's own number goes first.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer before the order of the
                ' factors is picked.
                Randomize()
                ' Rnd is in [0,1), so 2*Rnd()+1 is in [1,3) and Int gives 1 or 2. Example: Rnd=0.7
                ' gives 2.4, then 2, so the tile's own number is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If

                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction; only the sign differs.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's left number chiffre3g with this tile's right number chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then
                    ' Addition keeps a fixed order, with the neighbour's number first, as in row
                    ' 1.
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the lower neighbour matched. It pairs chiffre4h with this
            ' tile's bottom number chiffre1b, using the same four operator rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    ' Example for addition: chiffre4h=6 with chiffre1b=4 shows "6 + 4".
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ":"
                End If

            End If
            ' Rows with no touching neighbour show "/" and their result box is disabled, so it
            ' cannot be answered.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' With neither extra row present, the total box is also shown as "/" and disabled,
            ' leaving only row 1 to answer.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"

                fenetre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every active row's labels get nombrechiffre followed by "
            ' x". Rows 2 and 3 are labelled only if they were filled.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " " & "x"
                fenetre.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " " & "x"
                    fenetre.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " " & "x"
                    fenetre.m6.Text = nombrechiffre & " " & "x"
                End If

            End If

        End If

        ' Second placement, tried only when the first one did not snap: the tile is dropped just
        ' to the left of a placed tile. The scan mirrors the first one, but on the other edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            'condition proximite triangle disable
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the placed tile's left (g) edge is tested, because the
                                ' dropped tile sits on that side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10 px vertical tolerance as in the first placement.
                                If triangle38_3.Top - ctrl.Top <= 10 And triangle38_3.Top - ctrl.Top >= -10 Then
                                    ' The target slot is 30 px left of the placed tile. Example:
                                    ' placed Left=200 and dropped Left=165 gives 165-170=-5, so it
                                    ' passes and the tile snaps to Left=170.
                                    If triangle38_3.Left - (ctrl.Left - 30) <= 10 And triangle38_3.Left - (ctrl.Left - 30) >= -10 Then

                                        ' The left edge must have code 1 or 4; anything else sends
                                        ' the tile back and ends the handler.
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                            chiffrage()
                                            chiffre2g = chiffreg
                                            triangle38_3.Top = ctrl.Top
                                            ' Snapped exactly 30 px left of the placed tile, at
                                            ' the same Top.
                                            triangle38_3.Left = ctrl.Left - 30
                                            triangle38_3.Enabled = False
                                            trg2 = 1
                                            ' gauche is set only by this placement; no reset of it
                                            ' is shown in this handler.
                                            gauche = 1
                                        Else
                                            ' This rejection path does not touch Enabled, as in
                                            ' the first placement.
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Looks for a placed tile exactly 30 px further left; its right (d) edge touches this
            ' tile's left side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: this tile at Left=170 matches a neighbour at
                                    ' Left=140 with the same Top.
                                    If triangle38_3.Left - 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' The left neighbour's right number goes into
                                            ' chiffre3d, which row 2 pairs with this tile's left
                                            ' number chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            ' Rollback as before: triangle38_2's coordinates and
                                            ' enabled again.
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The lower-neighbour test is identical to the first placement's and writes the same
            ' shared chiffre4h.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' Exactly 53 px below with an equal Left; for example Top=100
                                    ' matches 153.
                                    If triangle38_3.Top + 53 = ctrl3.Top And triangle38_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check as in the first placement, again excluding the tile's own name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                ' Only an exact Top and Left match counts as an overlap; a partial
                                ' overlap is not detected here.
                                If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then

                                    triangle38_3.Enabled = True
                                    triangle38_3.Top = triangle38_2.Top
                                    triangle38_3.Left = triangle38_2.Left
                                    triangle38_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for a left-hand placement. Row 1 pairs the placed tile's left number
            ' chiffre2g with this tile's right number chiffre1d.
            If trg2 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()

                If operation = 1 Then
                    ' Addition shows the neighbour's number first, as in the other placements.
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger number first for subtraction. Example: chiffre2g=12 with chiffre1d=9
                    ' shows "12 - 9".
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If

                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"
                End If
                ' Row 2 uses the left neighbour's right number chiffre3d against this tile's left
                ' number chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        ' Addition order for row 2: the neighbour's number first.
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is the same bottom pairing, chiffre4h with chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = ":"
                    End If

                End If
                ' Rows without a neighbour are shown as "/" and disabled, as in the first
                ' placement.
                If trd2 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"

                    fenetre.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule: rows 2 and 3 only when their flags are
                ' 1.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " " & "x"
                    fenetre.m2.Text = nombrechiffre & " " & "x"

                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " " & "x"
                        fenetre.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " " & "x"
                        fenetre.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If

        End If

        ' Third placement, tried only when neither side placement snapped: the tile is dropped
        ' just above a placed tile. The placed tile's h key is tested.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            'condition proximite triangle disable
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Example key: for triangle7_6 this is "coul7_6h".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 measures the drop against the slot 53 px above the
                                ' placed tile. Example: placed Top=200 and dropped Top=150 gives
                                ' 150-200+53=3, so it passes.
                                If triangle38_3.Top - ctrl.Top + 53 <= 10 And triangle38_3.Top - ctrl.Top + 53 >= -10 Then
                                    ' The Left values must be within 10 px of each other. Example:
                                    ' 305 against 300 gives 5, so it passes and the tile snaps to
                                    ' Left=300.
                                    If triangle38_3.Left - ctrl.Left <= 10 And triangle38_3.Left - ctrl.Left >= -10 Then

                                        ' The h edge must have code 3 or 4, the same codes the
                                        ' lower-neighbour check uses.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                            chiffrage()
                                            chiffre2h = chiffreh
                                            ' Snapped to exactly 53 px above the placed tile, with
                                            ' the same Left.
                                            triangle38_3.Top = ctrl.Top - 53
                                            triangle38_3.Left = ctrl.Left
                                            triangle38_3.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' After snapping above, the tile looks for a placed tile exactly 30 px to its left
            ' whose right (d) edge must match.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact same row and Left-30, as in the second placement's
                                    ' side check.
                                    If triangle38_3.Left - 30 = ctrl2.Left And triangle38_3.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Then looks for a placed tile exactly 30 px to its right, testing that tile's left
            ' (g) edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Example: this tile at Left=300 matches a tile at Left=330
                                    ' with the same Top.
                                    If triangle38_3.Left + 30 = ctrl3.Left And triangle38_3.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle38_3.Top = triangle38_2.Top
                                            triangle38_3.Left = triangle38_2.Left
                                            triangle38_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap check on odd suffixes, again skipping the tile itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle38_3.Top = ctrl4.Top And triangle38_3.Left = ctrl4.Left And ctrl4.Name <> "triangle38_3" Then

                                    triangle38_3.Enabled = True
                                    triangle38_3.Top = triangle38_2.Top
                                    triangle38_3.Left = triangle38_2.Left
                                    triangle38_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for a placement above. Row 1 pairs the lower tile's h number chiffre2h with
            ' this tile's bottom number chiffre1b.
            If trg3 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()

                If operation = 1 Then
                    ' Addition shows the neighbour's number first.
                    fenetre.chiffre1.Text = chiffre2h
                    fenetre.chiffre2.Text = chiffre1b
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If

                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = ":"
                End If

                ' Row 2 here uses chiffre3d against this tile's left number chiffre1g, with the
                ' same four operator rules.
                If trd3 = 1 Then

                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If

                ' Row 3 again pairs chiffre4h with chiffre1b when trh3 is 1.
                If trh3 = 1 Then

                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are shown as "/" and disabled, as in the other two placements.
                If trd3 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"

                    fenetre.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " " & "x"
                    fenetre.m2.Text = nombrechiffre & " " & "x"

                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " " & "x"
                        fenetre.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " " & "x"
                        fenetre.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If
            End If

        End If

        ' At most one of trg1, trg2 and trg3 can be 1, because each later placement runs only when
        ' the earlier ones failed. The counter therefore rises by exactly 1 per successful drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that matched no placement and was never rejected, such as one onto an empty area,
        ' also returns the tile to triangle38_2's coordinates.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle38_3.Top = triangle38_2.Top
            triangle38_3.Left = triangle38_2.Left

        End If
    End Sub
End Class
