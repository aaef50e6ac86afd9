' Runs when the mouse is released over the tile triangle18_5 in Panel1. It tries to snap the tile
' against already placed tiles and checks that the colour codes on the touching edges agree. It
' then opens a calculseul window that holds up to three arithmetic pairs, built from the numbers
' on those touching edges. Placement runs as up to three passes, and each pass has four steps:
' snap to an anchor within 10 pixels, check exact side and lower neighbours, refuse any overlap
' with a placed odd-numbered tile, then build the window. Colour codes and edge numbers come from
' couleur_triangle and chiffrage, through the shared fields couleur1/couleur and
' chiffre/chiffred/chiffreg/chiffreh. A tile counts as placed when Enabled is False, and every
' rejection puts triangle18_5 back at triangle18_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles release of tile triangle18_5. A right click hides it and shows triangle18_6. Any
    ''' other release then tries to snap the tile beside a placed neighbour whose touching edge
    ''' colour matches. Anchors are tried in a fixed order: a tile on its left, then one on its
    ''' right, then one below. On success one exercise window opens and the counter goes up by one.
    ''' </summary>
    Private Sub triangle18_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_5.MouseUpEvent
        ' After this swap the snapping below does not run for triangle18_5, since the handler leaves
        ' here.
        If e.button = 2 Then
            ' Only visibility changes, so Enabled stays as it was and triangle18_5 is not treated
            ' as a placed tile by the scans. BringToFront raises triangle18_6 above its sibling
            ' controls so it is the one the user sees and grabs.
            triangle18_5.Visible = False
            triangle18_6.Visible = True
            triangle18_6.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag. A middle or other button release keeps
        ' _mouseDown as it was but still runs the snapping below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are fields, so they keep their values between releases and must be zeroed
        ' first. A stale 1 left from an earlier drop would skip passes, open a window or bump the
        ' counter. trgN marks that pass N snapped, trdN that a side neighbour paired, and trhN
        ' that a lower neighbour paired.
        trg1 = 0
        trd1 = 0
        trh1 = 0


        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle18_5's own edge numbers (left, right, bottom), fixed in code. Each one
        ' is set against a neighbour's number: chiffre1g with the left tile, chiffre1d with the
        ' right tile, chiffre1b with the tile below.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 3

        ' Pass 1 looks for an anchor tile to the left. Only even-numbered names (_2, _4, _6) for
        ' rows 1 to 61 are tried, so triangle18_5 can never anchor to itself. Each of the 183
        ' names is looked up by scanning every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                ' For example, a = 7 and b = 4 give "triangle7_4". Names with no matching control
                ' are simply never found.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' An anchor must already be placed (disabled), and its top must lie more
                        ' than one tile height above socle1's top. Tiles resting in that lower
                        ' strip are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8 letters of "triangle" and keeps the
                            ' suffix, so "triangle7_4" gives "coul7_4d". The trailing d picks the
                            ' anchor's right-hand edge, which touches triangle18_5's left edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call and holds the code for the
                            ' edge named in couleur1.
                            Call couleur_triangle()

                            ' Both axes allow plus or minus 10 pixels around the slot 30 pixels
                            ' right of the anchor. Example: with the anchor at Left 100 and Top
                            ' 200, a drop at Left 135 and Top 195 gives offsets 5 and -5, so it
                            ' snaps. A drop at Left 145 gives 15 and is ignored.
                            If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 And triangle18_5.Left - (ctrl.Left + 30) <= 10 And triangle18_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's right edge must carry code 3 or 4. Code 4 is
                                ' accepted by every edge test in this handler.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage reads the name in chiffre and leaves the matching
                                    ' right-edge number in chiffred, which is copied out at once
                                    ' because later calls overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping sets exact coordinates. The neighbour and overlap
                                    ' checks after this depend on that, because they compare with
                                    ' = instead of a tolerance. The scan goes on after a snap, so
                                    ' a later anchor that is still within 10 pixels of the new
                                    ' position would snap again and overwrite chiffre2d.
                                    triangle18_5.Top = ctrl.Top
                                    triangle18_5.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed. Other scans here (and
                                    ' any that use the same rule) will then treat it as an anchor
                                    ' or obstacle.
                                    triangle18_5.Enabled = False

                                    ' Setting trg1 skips passes 2 and 3 and fills row 1 of the
                                    ' exercise window with chiffre2d and chiffre1g.
                                    trg1 = 1
                                Else
                                    ' The tile was in range but its colours clash, so it goes back
                                    ' to triangle18_2's spot. The tile was never disabled on this
                                    ' path, so no Enabled reset is needed, and the handler ends
                                    ' without a window or a counter change.
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left

                                    Exit Sub

                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' After snapping, the slot exactly 30 pixels to the right is checked for a placed
        ' even-numbered tile. Unlike the anchor search, this check does not apply the socle1
        ' height rule.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The g suffix selects the neighbour's left edge, which touches
                                ' triangle18_5's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This is an exact match. Example: with triangle18_5 snapped at
                                ' Left 130 and Top 200, only a placed tile at Left 160 and Top 200
                                ' counts.
                                If triangle18_5.Left + 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then


                                    ' The neighbour's left edge must carry code 1 or 4. Any other
                                    ' code undoes the whole placement, even though the left anchor
                                    ' matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This number is set against chiffre1d in row 2 of the
                                        ' window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The lower neighbour must sit exactly 53 pixels further down at the same Left, and its h
        ' edge must carry code 2 or 4. Its number goes into chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then

                                    ' A mismatch here also undoes the snap, and it happens after
                                    ' any right-hand neighbour has already been recorded. Those
                                    ' recorded values are dropped because the handler exits before
                                    ' the window is built.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle bas droite
        For h = 1 To 61 Step 1
            ' This overlap check scans the odd-numbered names (_1, _3, _5) for a placed tile at
            ' exactly the same position. It runs whether or not pass 1 snapped, before any window
            ' is opened.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                triangle18_5.Enabled = True

                                ' The tile is re-enabled and sent back to triangle18_2's position.
                                ' Exiting here means a tile dropped onto an occupied slot never
                                ' opens a window or counts.
                                triangle18_5.Top = triangle18_2.Top
                                triangle18_5.Left = triangle18_2.Left
                                triangle18_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Only one calculseul window is created per release. Its labels are filled after Show, so
        ' the values appear as soon as the handler returns.
        If trg1 = 1 Then
            Dim frm1 As calculseul = New calculseul()
            frm1.Show()


            ' operation picks the sign: 1 is +, 2 is -, 3 is x, 4 is :. Any other value leaves row
            ' 1's numbers and sign as the form created them.
            If operation = 1 Then
                frm1.chiffre1.Text = chiffre2d
                frm1.chiffre2.Text = chiffre1g
                frm1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number comes first. Example: chiffre2d = 4 and
                ' chiffre1g = 9 give "9 - 4". Equal values take the Else branch, which shows the
                ' same digits either way.
                If chiffre2d > chiffre1g Then
                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else

                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d

                End If

                frm1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with about equal chance. That
                ' randomly swaps the two factors.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g

                Else

                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d


                End If

                frm1.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    frm1.chiffre1.Text = chiffre2d
                    frm1.chiffre2.Text = chiffre1g
                Else

                    frm1.chiffre1.Text = chiffre1g
                    frm1.chiffre2.Text = chiffre2d
                End If

                ' Division also puts the larger number first, the same rule as subtraction.
                frm1.signe1.Text = ":"

            End If

            ' Row 2 (chiffre3, chiffre4, signe2) pairs the right-hand neighbour's number with this
            ' tile's right-edge number. The same operation rules apply.
            If trd1 = 1 Then
                If operation = 1 Then
                    frm1.chiffre3.Text = chiffre3g
                    frm1.chiffre4.Text = chiffre1d
                    frm1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g

                    End If

                    frm1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then


                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d

                    Else

                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g


                    End If

                    frm1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        frm1.chiffre3.Text = chiffre3g
                        frm1.chiffre4.Text = chiffre1d
                    Else
                        frm1.chiffre3.Text = chiffre1d
                        frm1.chiffre4.Text = chiffre3g

                    End If

                    frm1.signe2.Text = ":"


                End If
            End If

            ' Row 3 pairs the lower neighbour's number chiffre4h with this tile's bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then


                    frm1.chiffre5.Text = chiffre4h
                    frm1.chiffre6.Text = chiffre1b
                    frm1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b

                    Else
                        frm1.chiffre5.Text = chiffre1b
                        frm1.chiffre6.Text = chiffre4h

                    End If
                    frm1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then


                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b

                    Else

                        frm1.chiffre5.Text = chiffre1b
                        frm1.chiffre6.Text = chiffre4h


                    End If

                    frm1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b
                    Else
                        frm1.chiffre5.Text = chiffre1b
                        frm1.chiffre6.Text = chiffre4h

                    End If

                    frm1.signe3.Text = ":"


                End If
            End If

            ' Rows without a neighbour pair show "/" and their answer box is disabled, so only the
            ' rows that exist can be answered.
            If trd1 = 0 Then

                frm1.chiffre3.Text = "/"
                frm1.chiffre4.Text = "/"
                frm1.resultat2.Text = "/"
                frm1.resultat2.Enabled = False
            End If


            If trh1 = 0 Then

                frm1.chiffre5.Text = "/"
                frm1.chiffre6.Text = "/"
                frm1.resultat3.Text = "/"
                frm1.resultat3.Enabled = False


            End If

            ' With only row 1 in use there is nothing to total, so the total box is blanked and
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                frm1.total.Text = "/"
                frm1.total.Enabled = False
            End If

            'multiplication*************
            If chiffremultiple = 1 Then

                ' When chiffremultiple is 1, each active row gets the label text nombrechiffre
                ' followed by " x". Rows without a pair keep whatever the form set in their m
                ' labels.
                frm1.m1.Text = nombrechiffre & " x"
                frm1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    frm1.m3.Text = nombrechiffre & " x"
                    frm1.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    frm1.m5.Text = nombrechiffre & " x"
                    frm1.m6.Text = nombrechiffre & " x"

                End If

            End If
        End If


        ' Pass 2 runs only when pass 1 found no left anchor. It looks for an anchor 30 pixels to
        ' the right of the drop point and uses the same 10-pixel tolerance and socle1 height rule.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The g suffix reads the anchor's left edge, because that is the
                                ' edge touching triangle18_5's right side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 And triangle18_5.Left - (ctrl.Left - 30) <= 10 And triangle18_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's left edge must carry code 1 or 4, the same rule
                                    ' as the right-neighbour check in pass 1.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This number is set against chiffre1d in row 1 of the
                                        ' pass-2 window.
                                        chiffre2g = chiffreg
                                        triangle18_5.Top = ctrl.Top
                                        ' Example: an anchor at Left 160 puts triangle18_5 at Left
                                        ' 130.
                                        triangle18_5.Left = ctrl.Left - 30
                                        triangle18_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub

                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor on the right, the side neighbour looked for is on the left: exactly
            ' 30 pixels less, same Top. Its right (d) edge must carry code 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        'triangle
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' This number is set against chiffre1g in row 2 of the
                                            ' pass-2 window.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle haut
            If trg2 = 1 Then
                ' The lower neighbour check is the same as pass 1's. It writes the same chiffre4h
                ' field that row 3 reads.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        '3ème triangle
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If


            ' This is the same odd-numbered overlap check, repeated for pass 2. It runs whenever
            ' pass 1 did not snap.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then

                                    triangle18_5.Enabled = True

                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is filled as in pass 1, but row 1 uses chiffre2g and chiffre1d, and row 2
            ' uses chiffre3d and chiffre1g.
            If trg2 = 1 Then

                Dim frm1 As calculseul = New calculseul()
                frm1.Show()
                'operation

                If operation = 1 Then
                    frm1.chiffre1.Text = chiffre2g
                    frm1.chiffre2.Text = chiffre1d
                    frm1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 2 and chiffre1d = 9 give "9 - 2".
                    If chiffre2g > chiffre1d Then
                        frm1.chiffre1.Text = chiffre2g
                        frm1.chiffre2.Text = chiffre1d
                    Else
                        frm1.chiffre1.Text = chiffre1d
                        frm1.chiffre2.Text = chiffre2g

                    End If

                    frm1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then


                        frm1.chiffre1.Text = chiffre2g
                        frm1.chiffre2.Text = chiffre1d

                    Else

                        frm1.chiffre1.Text = chiffre1d
                        frm1.chiffre2.Text = chiffre2g


                    End If

                    frm1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        frm1.chiffre1.Text = chiffre2g
                        frm1.chiffre2.Text = chiffre1d
                    Else
                        frm1.chiffre1.Text = chiffre1d
                        frm1.chiffre2.Text = chiffre2g

                    End If

                    frm1.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        frm1.chiffre3.Text = chiffre3d
                        frm1.chiffre4.Text = chiffre1g
                        frm1.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else

                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d

                        End If

                        frm1.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then


                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g

                        Else

                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d


                        End If
                        frm1.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else

                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d

                        End If

                        frm1.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then


                    If operation = 1 Then
                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b
                        frm1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else

                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h

                        End If
                        frm1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then


                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b

                        Else

                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h


                        End If
                        frm1.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else

                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h

                        End If
                        frm1.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are blanked and disabled exactly as in pass 1, driven by trd2 and
                ' trh2.
                If trd2 = 0 Then

                    frm1.chiffre3.Text = "/"
                    frm1.chiffre4.Text = "/"
                    frm1.resultat2.Text = "/"
                    frm1.resultat2.Enabled = False


                End If
                If trh2 = 0 Then

                    frm1.chiffre5.Text = "/"
                    frm1.chiffre6.Text = "/"
                    frm1.resultat3.Text = "/"
                    frm1.resultat3.Enabled = False

                End If


                If trd2 = 0 And trh2 = 0 Then

                    frm1.total.Text = "/"
                    frm1.total.Enabled = False
                End If


                'multiplication*************

                If chiffremultiple = 1 Then


                    ' The multiplication labels follow the same rule as pass 1, but check trd2 and
                    ' trh2.
                    frm1.m1.Text = nombrechiffre & " x"
                    frm1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then


                        frm1.m3.Text = nombrechiffre & " x"
                        frm1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        frm1.m5.Text = nombrechiffre & " x"
                        frm1.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If

        ' Pass 3 runs only when neither side pass snapped. It looks for an anchor directly below
        ' the tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The h suffix reads the anchor's top-facing edge code, since
                                ' triangle18_5 would sit above it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The target is 53 pixels above the anchor, with plus or minus 10
                                ' on each axis. Example: with the anchor at Top 300 and Left 100,
                                ' a drop at Top 250 and Left 104 gives 250 - 300 + 53 = 3 and an
                                ' offset of 4, so it snaps to Top 247 and Left 100.
                                If triangle18_5.Top - ctrl.Top + 53 <= 10 And triangle18_5.Top - ctrl.Top + 53 >= -10 And triangle18_5.Left - ctrl.Left <= 10 And triangle18_5.Left - ctrl.Left >= -10 Then


                                    ' The anchor's h edge must carry code 2 or 4, the same rule as
                                    ' the lower-neighbour checks in passes 1 and 2.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()


                                        ' This number is set against chiffre1b in row 1 of the
                                        ' pass-3 window.
                                        chiffre2h = chiffreh
                                        triangle18_5.Top = ctrl.Top - 53
                                        triangle18_5.Left = ctrl.Left

                                        triangle18_5.Enabled = False

                                        trg3 = 1


                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor below, both side neighbours are checked. This first one is the left
            ' neighbour: exactly 30 pixels left, same Top, with its d edge carrying code 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        'triangle
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' This number is set against chiffre1g in row 2 of the
                                            ' pass-3 window.
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True

                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next is the right-hand side: exactly 30 pixels right, same Top, with its g edge
            ' carrying code 1 or 4. A clash sends the tile back to triangle18_2's position.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        '3ème triangle
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle18_5.Left + 30 = ctrl3.Left And triangle18_5.Top = ctrl3.Top Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1


                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True

                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle bas droite
            For h = 1 To 61 Step 1
                ' This is the overlap check for pass 3, the same as in the other passes, and it
                ' runs before the window is built.
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then

                                    triangle18_5.Enabled = True

                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The pass-3 window uses chiffre2h and chiffre1b in row 1 and chiffre3d and chiffre1g
            ' in row 2.
            If trg3 = 1 Then
                Dim frm1 As calculseul = New calculseul()
                frm1.Show()


                If operation = 1 Then
                    frm1.chiffre1.Text = chiffre2h
                    frm1.chiffre2.Text = chiffre1b
                    frm1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2h = 7 and chiffre1b = 3 give "7 - 3".
                    If chiffre2h > chiffre1b Then
                        frm1.chiffre1.Text = chiffre2h
                        frm1.chiffre2.Text = chiffre1b

                    Else
                        frm1.chiffre1.Text = chiffre1b
                        frm1.chiffre2.Text = chiffre2h
                    End If


                    frm1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then


                        frm1.chiffre1.Text = chiffre2h
                        frm1.chiffre2.Text = chiffre1b

                    Else

                        frm1.chiffre1.Text = chiffre1b
                        frm1.chiffre2.Text = chiffre2h


                    End If
                    frm1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        frm1.chiffre1.Text = chiffre2h
                        frm1.chiffre2.Text = chiffre1b

                    Else
                        frm1.chiffre1.Text = chiffre1b
                        frm1.chiffre2.Text = chiffre2h
                    End If

                    frm1.signe1.Text = ":"


                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        frm1.chiffre3.Text = chiffre3d
                        frm1.chiffre4.Text = chiffre1g
                        frm1.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else

                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d


                        End If
                        frm1.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then


                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g

                        Else
                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d


                        End If

                        frm1.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            frm1.chiffre3.Text = chiffre3d
                            frm1.chiffre4.Text = chiffre1g
                        Else

                            frm1.chiffre3.Text = chiffre1g
                            frm1.chiffre4.Text = chiffre3d


                        End If
                        frm1.signe2.Text = ":"

                    End If
                End If


                ' Row 3 is filled only when trh3 is 1, using the same chiffre4h and chiffre1b
                ' pairing as the other passes.
                If trh3 = 1 Then

                    If operation = 1 Then
                        frm1.chiffre5.Text = chiffre4h
                        frm1.chiffre6.Text = chiffre1b
                        frm1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else
                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h

                        End If
                        frm1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then


                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b

                        Else

                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h


                        End If
                        frm1.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            frm1.chiffre5.Text = chiffre4h
                            frm1.chiffre6.Text = chiffre1b
                        Else
                            frm1.chiffre5.Text = chiffre1b
                            frm1.chiffre6.Text = chiffre4h

                        End If

                        frm1.signe3.Text = ":"

                    End If
                End If
                ' The blanking rules match passes 1 and 2, driven here by trd3 and trh3.
                If trd3 = 0 Then
                    frm1.chiffre3.Text = "/"
                    frm1.chiffre4.Text = "/"
                    frm1.resultat2.Text = "/"
                    frm1.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    frm1.chiffre5.Text = "/"
                    frm1.chiffre6.Text = "/"
                    frm1.resultat3.Text = "/"
                    frm1.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    frm1.total.Text = "/"
                    frm1.total.Enabled = False
                End If


                'multiplication*************

                If chiffremultiple = 1 Then


                    frm1.m1.Text = nombrechiffre & " x"
                    frm1.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then


                        frm1.m3.Text = nombrechiffre & " x"
                        frm1.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then


                        frm1.m5.Text = nombrechiffre & " x"
                        frm1.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' At most one pass can set its flag, because each later pass runs only if the earlier ones
        ' failed. Each accepted drop therefore adds exactly 1.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            'incrémentation 1 triangle
            compteurtriangle = compteurtriangle + 1
            ' The whole-number counter is written to the label as text.
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in range in any pass. The tile goes back to triangle18_2's position,
        ' and since it was never disabled, it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_5.Top = triangle18_2.Top
            triangle18_5.Left = triangle18_2.Left
        End If

    End Sub

End Class
