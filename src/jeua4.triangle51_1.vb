' Handles the release of the draggable tile triangle51_1 on Panel1. It tries to snap the tile next
' to an already placed (disabled) tile, checks the colour code of every edge it touches, and then
' either locks the tile in place or sends it back to the spot of its twin triangle51_2. Three
' anchor attempts run in a fixed order: anchor on the left, anchor on the right, anchor below.
' Each later attempt runs only if the earlier ones snapped nothing, and each then looks for more
' touching neighbours. Throughout, the code sets couleur1 before calling couleur_triangle and
' reads couleur after it, and sets chiffre before chiffrage and reads chiffred, chiffreg or
' chiffreh after it. When the tile stays, a new calculseul form shows one arithmetic row per
' touching edge, and the placed-tile counter goes up.
Imports System.Math
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form
    Private Sub triangle51_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_1.MouseUpEvent
        ' The right button hides this tile and brings triangle51_2 to the front in its place. The
        ' code below does not run afterwards.
        If e.button = 2 Then
            triangle51_1.Visible = False
            triangle51_2.Visible = True
            triangle51_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown. Any button other than 1 and 2 still falls through
            ' to the placement logic below.
            _mouseDown = False
        End If
        
        ' These flags are class fields, so all nine are cleared on every release. trgN records
        ' that attempt N locked the tile onto an anchor. trdN and trhN record that a second and a
        ' third touching edge were found for that attempt, and they decide which calculseul rows
        ' get filled. Values left over from an earlier drop would otherwise add rows or count a
        ' tile that was sent back.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed edge values of this tile for its g, d and b sides. chiffre1g is paired with an
        ' anchor's d value when the anchor is on the left. chiffre1d is paired with a g value from
        ' the right. chiffre1b is paired with an h value from below.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 4
        ' First attempt, with the anchor on the left. Candidate names are triangle{a}_{b} with a
        ' from 1 to 61 and b in 2, 4, 6, so only even-suffixed tiles can anchor. Each name is
        ' found by walking every control of Panel1, which makes 183 full scans per attempt.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & (a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed when it is disabled. The Top test also skips any
                        ' tile whose top is not at least one triangle1_1 height above socle1's
                        ' top. Only the anchor scans use this height limit; the neighbour scans do
                        ' not.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle" and
                            ' keeps the rest. For example, "triangle12_4" gives "coul12_4d", the
                            ' key for that tile's d edge. The trailing letter picks which edge of
                            ' the other tile is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the tile must lie within 10 pixels, either way, of the
                            ' spot 30 pixels right of the anchor at the same height. Example: with
                            ' the anchor at Left 200, Top 100, a release at Left 236, Top 95 gives
                            ' 236 - 230 = 6 and 5, both inside, so it snaps. A release at Left 242
                            ' gives 12 and does not.
                            If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And (triangle51_1.Left - (ctrl.Left + 30)) <= 10 And (triangle51_1.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Every value from 1 to 4 is accepted on the anchor's d edge. Any
                                ' other value returns the tile to triangle51_2's spot and ends the
                                ' handler with trg1 still 0, so no form is shown and the counter
                                ' does not change.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the anchor's d value for row 1 of the form,
                                    ' where it is paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The tile is moved exactly onto the grid spot and disabled,
                                    ' which marks it as placed for later scans. The loops keep
                                    ' going after a match, so a later anchor within range can
                                    ' overwrite chiffre2d and the position again.
                                    triangle51_1.Top = ctrl.Top
                                    triangle51_1.Left = ctrl.Left + 30
                                    triangle51_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Right-hand neighbour for attempt 1. Any placed even tile exactly 30 pixels to the right
        ' at the same Top must offer 3 or 4 on its g edge. Exact equality works here because the
        ' tile already sits on the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & (c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the tile snapped to Left 230, Top 100, a placed
                                ' tile at Left 260, Top 100 is its right neighbour, and that
                                ' tile's g value becomes chiffre3g for row 2.
                                If triangle51_1.Left + 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the snap. The tile
                                        ' returns to triangle51_2's spot and is enabled again, so
                                        ' it no longer counts as placed. Exit Sub then skips the
                                        ' form and the counter even though trg1 is already 1.
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        triangle51_1.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour below for attempt 1. A placed even tile exactly 53 pixels lower at the same
        ' Left must offer 1 or 4 on its h edge. Its value goes to chiffre4h and is paired later
        ' with chiffre1b in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & (f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: a tile snapped at Top 100 finds a lower neighbour only
                                ' at Top 153 with the same Left.
                                If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' Same undo as for a bad right neighbour: back to
                                        ' triangle51_2's spot, enabled again, nothing counted.
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        triangle51_1.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check, which runs whether or not the anchor step snapped. Any disabled
        ' odd-suffixed tile (i in 1, 3, 5) already at exactly this Top and Left sends the tile
        ' back. The name test skips triangle51_1 itself, because after a successful snap it is
        ' disabled and would otherwise always match.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                triangle51_1.Enabled = True
                                triangle51_1.Top = triangle51_2.Top
                                triangle51_1.Left = triangle51_2.Left
                                triangle51_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise for attempt 1 in a new calculseul form, one row per touching edge.
        ' Row 1 pairs the anchor's d value with chiffre1g. Row 2 pairs the right neighbour's g
        ' value with chiffre1d. Row 3 pairs the lower neighbour's h value with chiffre1b. The form
        ' is shown before its fields are filled.
        If trg1 = 1 Then
            Dim nouveaujeu1 As New calculseul
            nouveaujeu1.Show()
            ' operation picks the sign. Code 1 adds in fixed order. Codes 2 and 4 put whichever
            ' value compares greater with > first. Code 3 orders the pair at random.
            If operation = 1 Then
                nouveaujeu1.chiffre1.Text = chiffre2d
                nouveaujeu1.chiffre2.Text = chiffre1g

                nouveaujeu1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example: if chiffre2d is 7, then 7 > 1 and the row reads 7 - 1. If chiffre2d is
                ' 0, the else branch gives 1 - 0. Equal values also take the else branch, which
                ' puts this tile's value first.
                If chiffre2d > chiffre1g Then
                    nouveaujeu1.chiffre1.Text = chiffre2d
                    nouveaujeu1.chiffre2.Text = chiffre1g

                Else
                    nouveaujeu1.chiffre1.Text = chiffre1g
                    nouveaujeu1.chiffre2.Text = chiffre2d

                End If
                nouveaujeu1.signe1.Text = "-"


            ElseIf operation = 3 Then


                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1). So 2
                ' * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with equal odds. For example,
                ' Rnd 0.7 gives 2.4, Int gives 2, and the pair is swapped.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nouveaujeu1.chiffre1.Text = chiffre2d
                    nouveaujeu1.chiffre2.Text = chiffre1g

                Else
                    nouveaujeu1.chiffre1.Text = chiffre1g
                    nouveaujeu1.chiffre2.Text = chiffre2d

                End If
                nouveaujeu1.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    nouveaujeu1.chiffre1.Text = chiffre2d
                    nouveaujeu1.chiffre2.Text = chiffre1g
                Else
                    nouveaujeu1.chiffre1.Text = chiffre1g
                    nouveaujeu1.chiffre2.Text = chiffre2d

                End If
                nouveaujeu1.signe1.Text = ":"


            End If

            ' Row 2 exists only when a right neighbour was accepted. Its pair is chiffre3g and
            ' this tile's chiffre1d, under the same sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouveaujeu1.chiffre3.Text = chiffre3g
                    nouveaujeu1.chiffre4.Text = chiffre1d
                    nouveaujeu1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveaujeu1.chiffre3.Text = chiffre3g
                        nouveaujeu1.chiffre4.Text = chiffre1d

                    Else
                        nouveaujeu1.chiffre3.Text = chiffre1d
                        nouveaujeu1.chiffre4.Text = chiffre3g

                    End If
                    nouveaujeu1.signe2.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaujeu1.chiffre3.Text = chiffre3g
                        nouveaujeu1.chiffre4.Text = chiffre1d

                    Else
                        nouveaujeu1.chiffre3.Text = chiffre1d
                        nouveaujeu1.chiffre4.Text = chiffre3g

                    End If
                    nouveaujeu1.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveaujeu1.chiffre3.Text = chiffre3g
                        nouveaujeu1.chiffre4.Text = chiffre1d
                    Else
                        nouveaujeu1.chiffre3.Text = chiffre1d
                        nouveaujeu1.chiffre4.Text = chiffre3g

                    End If
                    nouveaujeu1.signe2.Text = ":"


                End If
            End If

            ' Row 3 exists only when a lower neighbour was accepted. Its pair is chiffre4h and
            ' this tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouveaujeu1.chiffre5.Text = chiffre4h
                    nouveaujeu1.chiffre6.Text = chiffre1b
                    nouveaujeu1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nouveaujeu1.chiffre5.Text = chiffre4h
                        nouveaujeu1.chiffre6.Text = chiffre1b

                    Else
                        nouveaujeu1.chiffre5.Text = chiffre1b
                        nouveaujeu1.chiffre6.Text = chiffre4h

                    End If
                    nouveaujeu1.signe3.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaujeu1.chiffre5.Text = chiffre4h
                        nouveaujeu1.chiffre6.Text = chiffre1b

                    Else
                        nouveaujeu1.chiffre5.Text = chiffre1b
                        nouveaujeu1.chiffre6.Text = chiffre4h

                    End If
                    nouveaujeu1.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouveaujeu1.chiffre5.Text = chiffre4h
                        nouveaujeu1.chiffre6.Text = chiffre1b
                    Else
                        nouveaujeu1.chiffre5.Text = chiffre1b
                        nouveaujeu1.chiffre6.Text = chiffre4h

                    End If
                    nouveaujeu1.signe3.Text = ":"


                End If
            End If

            ' A row with no touching neighbour shows "/" in each field and has its answer box
            ' disabled. When both extra rows are missing, the total box is disabled as well,
            ' leaving only row 1 to answer.
            If trd1 = 0 Then
                nouveaujeu1.chiffre3.Text = "/"
                nouveaujeu1.chiffre4.Text = "/"
                nouveaujeu1.resultat2.Text = "/"
                nouveaujeu1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouveaujeu1.chiffre5.Text = "/"
                nouveaujeu1.chiffre6.Text = "/"
                nouveaujeu1.resultat3.Text = "/"
                nouveaujeu1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                nouveaujeu1.total.Text = "/"
                nouveaujeu1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a label m1 to m6. For example,
            ' nombrechiffre 3 gives the label "3 x". Rows 2 and 3 get their labels only when their
            ' neighbour was found.
            If chiffremultiple = 1 Then
                nouveaujeu1.m1.Text = nombrechiffre & " x"
                nouveaujeu1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    nouveaujeu1.m3.Text = nombrechiffre & " x"
                    nouveaujeu1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    nouveaujeu1.m5.Text = nombrechiffre & " x"
                    nouveaujeu1.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Second attempt, tried only when no left anchor was taken, with the anchor on the right.
        ' The snap spot is 30 pixels left of the anchor, and the anchor's g edge must offer 3 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the anchor at Left 200, Top 100, the target spot
                                ' is Left 170. A release at Left 165, Top 108 gives -5 and 8, so
                                ' it snaps.
                                If triangle51_1.Top - ctrl.Top <= 10 And triangle51_1.Top - ctrl.Top >= -10 And (triangle51_1.Left - (ctrl.Left - 30)) <= 10 And (triangle51_1.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_1.Top = ctrl.Top
                                        triangle51_1.Left = ctrl.Left - 30
                                        triangle51_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and in no other branch of this
                                        ' handler.
                                        gauche = 1
                                    Else
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour for attempt 2. A placed even tile exactly 30 pixels left of the
            ' snapped tile must offer a value from 1 to 4 on its d edge. Its value, chiffre3d, is
            ' paired later with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & (c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A bad left neighbour undoes the snap the same way as
                                            ' in attempt 1.
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour below for attempt 2, with the same test as in attempt 1: exactly 53 pixels
            ' down, h edge 1 or 4, value into chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle51_1.Top + 53 = ctrl3.Top And triangle51_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check as after attempt 1. It also runs when attempt 2 did not snap, in
            ' which case the tile is still enabled at its release spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                    triangle51_1.Enabled = True
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    triangle51_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 2. Row 1 pairs the right anchor's g value chiffre2g with this
            ' tile's chiffre1d. Row 2 pairs a left neighbour's d value with chiffre1g. Row 3 pairs
            ' the lower neighbour with chiffre1b. Sign and ordering rules are the same as in
            ' attempt 1.
            If trg2 = 1 Then
                Dim nouveaujeu2 As New calculseul
                nouveaujeu2.Show()
                If operation = 1 Then
                    nouveaujeu2.chiffre1.Text = chiffre2g
                    nouveaujeu2.chiffre2.Text = chiffre1d
                    nouveaujeu2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouveaujeu2.chiffre1.Text = chiffre2g
                        nouveaujeu2.chiffre2.Text = chiffre1d

                    Else
                        nouveaujeu2.chiffre1.Text = chiffre1d
                        nouveaujeu2.chiffre2.Text = chiffre2g

                    End If
                    nouveaujeu2.signe1.Text = "-"


                ElseIf operation = 3 Then


                    ' Random order for multiplication, drawn the same way as in attempt 1.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaujeu2.chiffre1.Text = chiffre2g
                        nouveaujeu2.chiffre2.Text = chiffre1d

                    Else
                        nouveaujeu2.chiffre1.Text = chiffre1d
                        nouveaujeu2.chiffre2.Text = chiffre2g

                    End If
                    nouveaujeu2.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveaujeu2.chiffre1.Text = chiffre2g
                        nouveaujeu2.chiffre2.Text = chiffre1d
                    Else
                        nouveaujeu2.chiffre1.Text = chiffre1d
                        nouveaujeu2.chiffre2.Text = chiffre2g

                    End If
                    nouveaujeu2.signe1.Text = ":"


                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveaujeu2.chiffre3.Text = chiffre3d
                        nouveaujeu2.chiffre4.Text = chiffre1g
                        nouveaujeu2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaujeu2.chiffre3.Text = chiffre3d
                            nouveaujeu2.chiffre4.Text = chiffre1g

                        Else
                            nouveaujeu2.chiffre3.Text = chiffre1g
                            nouveaujeu2.chiffre4.Text = chiffre3d

                        End If
                        nouveaujeu2.signe2.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaujeu2.chiffre3.Text = chiffre3d
                            nouveaujeu2.chiffre4.Text = chiffre1g

                        Else
                            nouveaujeu2.chiffre3.Text = chiffre1g
                            nouveaujeu2.chiffre4.Text = chiffre3d

                        End If
                        nouveaujeu2.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaujeu2.chiffre3.Text = chiffre3d
                            nouveaujeu2.chiffre4.Text = chiffre1g
                        Else
                            nouveaujeu2.chiffre3.Text = chiffre1g
                            nouveaujeu2.chiffre4.Text = chiffre3d

                        End If
                        nouveaujeu2.signe2.Text = ":"


                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveaujeu2.chiffre5.Text = chiffre4h
                        nouveaujeu2.chiffre6.Text = chiffre1b
                        nouveaujeu2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveaujeu2.chiffre5.Text = chiffre4h
                            nouveaujeu2.chiffre6.Text = chiffre1b

                        Else
                            nouveaujeu2.chiffre5.Text = chiffre1b
                            nouveaujeu2.chiffre6.Text = chiffre4h

                        End If
                        nouveaujeu2.signe3.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaujeu2.chiffre5.Text = chiffre4h
                            nouveaujeu2.chiffre6.Text = chiffre1b

                        Else
                            nouveaujeu2.chiffre5.Text = chiffre1b
                            nouveaujeu2.chiffre6.Text = chiffre4h

                        End If
                        nouveaujeu2.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveaujeu2.chiffre5.Text = chiffre4h
                            nouveaujeu2.chiffre6.Text = chiffre1b
                        Else
                            nouveaujeu2.chiffre5.Text = chiffre1b
                            nouveaujeu2.chiffre6.Text = chiffre4h

                        End If
                        nouveaujeu2.signe3.Text = ":"


                    End If
                End If

                ' Missing rows are blanked and disabled exactly as for the first form.
                If trd2 = 0 Then
                    nouveaujeu2.chiffre3.Text = "/"
                    nouveaujeu2.chiffre4.Text = "/"
                    nouveaujeu2.resultat2.Text = "/"
                    nouveaujeu2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouveaujeu2.chiffre5.Text = "/"
                    nouveaujeu2.chiffre6.Text = "/"
                    nouveaujeu2.resultat3.Text = "/"
                    nouveaujeu2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveaujeu2.total.Text = "/"
                    nouveaujeu2.total.Enabled = False
                End If
                ' Labels appear only on the rows that were filled.
                If chiffremultiple = 1 Then
                    nouveaujeu2.m1.Text = nombrechiffre & " x"
                    nouveaujeu2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        nouveaujeu2.m3.Text = nombrechiffre & " x"
                        nouveaujeu2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        nouveaujeu2.m5.Text = nombrechiffre & " x"
                        nouveaujeu2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Third attempt, only when neither side anchor snapped, with the anchor below. The window
        ' holds when triangle51_1.Top lies within 10 pixels of ctrl.Top - 53, so the tile sits one
        ' row above the anchor. Example: anchor Top 153 and release Top 96 give 96 - 153 + 53 =
        ' -4, so it snaps.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & (a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle51_1.Top - ctrl.Top + 53 <= 10 And triangle51_1.Top - ctrl.Top + 53 >= -10 And (triangle51_1.Left - ctrl.Left) <= 10 And (triangle51_1.Left - ctrl.Left) >= -10 Then
                                    ' The anchor's h edge must offer 1 or 4. Its value, chiffre2h,
                                    ' forms row 1 together with chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile is snapped exactly 53 pixels above the anchor
                                        ' at the same Left and disabled as placed.
                                        triangle51_1.Top = ctrl.Top - 53
                                        triangle51_1.Left = ctrl.Left
                                        triangle51_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_1.Top = triangle51_2.Top
                                        triangle51_1.Left = triangle51_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours for attempt 3. The left neighbour is at Left - 30, must offer 1 to 4
            ' on its d edge, and goes into chiffre3d. The right neighbour is at Left + 30, must
            ' offer 3 or 4 on its g edge, and goes into chiffre3g. Both set the same flag, trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & (c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_1.Left - 30 = ctrl2.Left And triangle51_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Any bad side neighbour undoes the snap and leaves
                                            ' without a form.
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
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
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & (f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_1.Left + 30 = ctrl3.Left And triangle51_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle51_1.Top = triangle51_2.Top
                                            triangle51_1.Left = triangle51_2.Left
                                            triangle51_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for attempt 3, identical to the earlier ones.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_1.Top = ctrl4.Top And triangle51_1.Left = ctrl4.Left And ctrl4.Name <> "triangle51_1" Then
                                    triangle51_1.Enabled = True
                                    triangle51_1.Top = triangle51_2.Top
                                    triangle51_1.Left = triangle51_2.Left
                                    triangle51_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for attempt 3. Row 1 pairs the lower anchor's h value with chiffre1b. Row 2 is
            ' filled from chiffre3d and chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then
                Dim nouveaujeu3 As New calculseul
                nouveaujeu3.Show()
                If operation = 1 Then
                    nouveaujeu3.chiffre1.Text = chiffre2h
                    nouveaujeu3.chiffre2.Text = chiffre1b
                    nouveaujeu3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nouveaujeu3.chiffre1.Text = chiffre2h
                        nouveaujeu3.chiffre2.Text = chiffre1b

                    Else
                        nouveaujeu3.chiffre1.Text = chiffre1b
                        nouveaujeu3.chiffre2.Text = chiffre2h

                    End If
                    nouveaujeu3.signe1.Text = "-"


                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaujeu3.chiffre1.Text = chiffre2h
                        nouveaujeu3.chiffre2.Text = chiffre1b

                    Else
                        nouveaujeu3.chiffre1.Text = chiffre1b
                        nouveaujeu3.chiffre2.Text = chiffre2h

                    End If
                    nouveaujeu3.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nouveaujeu3.chiffre1.Text = chiffre2h
                        nouveaujeu3.chiffre2.Text = chiffre1b
                    Else
                        nouveaujeu3.chiffre1.Text = chiffre1b
                        nouveaujeu3.chiffre2.Text = chiffre2h

                    End If
                    nouveaujeu3.signe1.Text = ":"


                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveaujeu3.chiffre3.Text = chiffre3d
                        nouveaujeu3.chiffre4.Text = chiffre1g
                        nouveaujeu3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaujeu3.chiffre3.Text = chiffre3d
                            nouveaujeu3.chiffre4.Text = chiffre1g

                        Else
                            nouveaujeu3.chiffre3.Text = chiffre1g
                            nouveaujeu3.chiffre4.Text = chiffre3d

                        End If
                        nouveaujeu3.signe2.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaujeu3.chiffre3.Text = chiffre3d
                            nouveaujeu3.chiffre4.Text = chiffre1g

                        Else
                            nouveaujeu3.chiffre3.Text = chiffre1g
                            nouveaujeu3.chiffre4.Text = chiffre3d

                        End If
                        nouveaujeu3.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaujeu3.chiffre3.Text = chiffre3d
                            nouveaujeu3.chiffre4.Text = chiffre1g
                        Else
                            nouveaujeu3.chiffre3.Text = chiffre1g
                            nouveaujeu3.chiffre4.Text = chiffre3d

                        End If
                        nouveaujeu3.signe2.Text = ":"


                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveaujeu3.chiffre5.Text = chiffre4h
                        nouveaujeu3.chiffre6.Text = chiffre1b
                        nouveaujeu3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouveaujeu3.chiffre5.Text = chiffre4h
                            nouveaujeu3.chiffre6.Text = chiffre1b

                        Else
                            nouveaujeu3.chiffre5.Text = chiffre1b
                            nouveaujeu3.chiffre6.Text = chiffre4h

                        End If
                        nouveaujeu3.signe3.Text = "-"


                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaujeu3.chiffre5.Text = chiffre4h
                            nouveaujeu3.chiffre6.Text = chiffre1b

                        Else
                            nouveaujeu3.chiffre5.Text = chiffre1b
                            nouveaujeu3.chiffre6.Text = chiffre4h

                        End If
                        nouveaujeu3.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouveaujeu3.chiffre5.Text = chiffre4h
                            nouveaujeu3.chiffre6.Text = chiffre1b
                        Else
                            nouveaujeu3.chiffre5.Text = chiffre1b
                            nouveaujeu3.chiffre6.Text = chiffre4h

                        End If
                        nouveaujeu3.signe3.Text = ":"


                    End If
                End If

                ' Blanking rules for missing rows are the same as for the other two forms.
                If trd3 = 0 Then
                    nouveaujeu3.chiffre3.Text = "/"
                    nouveaujeu3.chiffre4.Text = "/"
                    nouveaujeu3.resultat2.Text = "/"
                    nouveaujeu3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouveaujeu3.chiffre5.Text = "/"
                    nouveaujeu3.chiffre6.Text = "/"
                    nouveaujeu3.resultat3.Text = "/"
                    nouveaujeu3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveaujeu3.total.Text = "/"
                    nouveaujeu3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nouveaujeu3.m1.Text = nombrechiffre & " x"
                    nouveaujeu3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        nouveaujeu3.m3.Text = nombrechiffre & " x"
                        nouveaujeu3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        nouveaujeu3.m5.Text = nombrechiffre & " x"
                        nouveaujeu3.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Every path that sent the tile back after a snap has already left through Exit Sub. So
        ' reaching this point with a trg flag set means the tile stayed, and the counter grows by
        ' one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was within reach. The tile goes back to triangle51_2's spot, and since no snap
        ' disabled it on this path, it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_1.Top = triangle51_2.Top
            triangle51_1.Left = triangle51_2.Left
        End If
    End Sub
End Class
