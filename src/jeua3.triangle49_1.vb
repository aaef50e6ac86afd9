' Handles the release of the tile triangle49_1 on Panel1. The handler tries to snap the tile
' beside or above a tile that is already placed, checks each touching edge's color code, and opens
' a calculseul window holding the sums the player must work out. It runs up to three mutually
' exclusive phases, keyed on where the placed tile lies: on the left, on the right, or below. The
' first phase that snaps decides which pairs of digits are filled in. The phases share form-level
' state: couleur1 and couleur around couleur_triangle(), chiffre and chiffred/chiffreg/chiffreh
' around chiffrage(), and the trg/trd/trh flags. A rejected color on a matched neighbour, or an
' overlap, puts the tile back at triangle49_2's position and leaves before any window opens or the
' counter changes.
Imports AxTransPicture

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Each phase first looks for a snap target within 10 pixels, then looks for further neighbours
    ''' at exact offsets from the snapped position. Horizontal neighbours sit 30 pixels apart and
    ''' vertical ones 53 pixels apart. Because phase 2 runs only when phase 1 found nothing, and
    ''' phase 3 only when neither did, at most one calculseul window opens per release.
    ''' </summary>
    Private Sub triangle49_1_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle49_1.MouseUpEvent
        ' choix, choix2 and choix3 each hold the window of one phase. Only the window of the phase
        ' that snapped is ever created.
        Dim choix As calculseul
        Dim choix2 As calculseul
        Dim choix3 As calculseul
        ' The right button hides this tile and shows triangle49_2 in its place; the drop checks
        ' below do not run for triangle49_1.
        If e.button = 2 Then
            triangle49_1.Visible = False
            triangle49_2.Visible = True
            triangle49_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any button other than the right one still
        ' goes through the drop checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are cleared on every release. trgN means phase N snapped to its first
        ' neighbour; trdN and trhN mean a second or third neighbour was found for the same phase.
        ' Later steps and the final counter update read only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge digits: 2 on the left edge, 1 on the right edge and 8 on
        ' the bottom edge. Each one is paired with the digit on the facing edge of a neighbour
        ' when the window is filled.
        chiffre1g = 2
        chiffre1d = 1
        chiffre1b = 8
        ' Phase 1 looks for a placed tile directly to the left. Names are built as triangle{a}_{b}
        ' with a from 1 to 61 and b in 2, 4, 6, which gives 183 names. Each name is looked up by
        ' walking all of Panel1.Controls, so the cost grows with names times controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles are considered, and a drop leaves a snapped tile
                        ' disabled. The tile must also have its top more than one triangle1_1
                        ' height above socle1's top, so tiles lower than that are never snap
                        ' targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from position 9 takes everything after the eight-letter prefix
                            ' "triangle". For example, "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d", the key for that tile's right ("d") edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set before the call and couleur is read right after it,
                            ' so the color test that follows depends on this order.
                            couleur_triangle()
                            ' The target spot is the placed tile's Top and Left+30, with 10 pixels
                            ' of tolerance on each axis. Example: a placed tile at Left 200, Top
                            ' 100 gives a target of Left 230. A drop at Left 237, Top 95 differs
                            ' by 7 and -5, so it snaps.
                            If (triangle49_1.Top - ctrl.Top) <= 10 And (triangle49_1.Top - ctrl.Top) >= -10 And (triangle49_1.Left - (ctrl.Left + 30)) <= 10 And (triangle49_1.Left - (ctrl.Left + 30)) >= -10 Then
                                ' A right ("d") edge accepts color codes 1 to 4. Any other code
                                ' rejects the drop, but only for a tile already inside the snap
                                ' window.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same key before chiffrage() is called.
                                    ' chiffred is then copied as the neighbour digit that meets
                                    ' this tile's left edge.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' After the snap, the scan goes on. Later tiles are compared
                                    ' against the new, snapped position, so when several match,
                                    ' the last one in scan order wins.
                                    triangle49_1.Top = ctrl.Top
                                    triangle49_1.Left = ctrl.Left + 30
                                    triangle49_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile goes back to triangle49_2's position and the
                                    ' handler ends. No window opens and the counter is not
                                    ' updated.
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Once the tile has snapped, it looks for a placed tile exactly 30 pixels to its right on
        ' the same row. Exact equality is used because snapped tiles sit on the same 30-pixel
        ' grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle49_1.Left + 30) = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then
                                    ' A left ("g") edge accepts only codes 3 and 4. chiffre3g
                                    ' becomes the digit facing this tile's right edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled by the snap, so a rejection here
                                        ' must also re-enable it before moving it back to
                                        ' triangle49_2's spot.
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        triangle49_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next it looks for a placed tile exactly 53 pixels below with the same Left. That tile's
        ' top ("h") edge must carry code 1 or 4, and its digit goes into chiffre4h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: with triangle49_1 snapped at Top 100, a tile counts as
                                ' the lower neighbour only if its Top is exactly 153 and its Left
                                ' is the same.
                                If (triangle49_1.Top + 53) = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        triangle49_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not phase 1 snapped. It covers names with odd suffixes
        ' 1, 3 and 5. Any such disabled tile sitting exactly on triangle49_1's position makes the
        ' drop fail.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle49_1 has an odd suffix too, and it is disabled once snapped,
                            ' so its own name must be excluded or it would always collide with
                            ' itself.
                            If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                triangle49_1.Enabled = True
                                triangle49_1.Top = triangle49_2.Top
                                triangle49_1.Left = triangle49_2.Left
                                triangle49_1.Enabled = True
                                ' Leaving here comes before the window is built and before the
                                ' counter update, so a drop onto an occupied spot leaves no trace
                                ' except the tile's move back.
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' The calculseul window gets up to three rows. Row 1 always comes from the snap neighbour;
        ' rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            choix = New calculseul
            ' The window is shown before its fields are filled. Show does not block, so the
            ' handler goes on writing into the open window.
            choix.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value the row keeps only what calculseul starts with.
            If operation = 1 Then
                choix.chiffre1.Text = chiffre2d
                choix.chiffre2.Text = chiffre1g
                choix.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the value that compares greater with > goes first. Example: a
                ' neighbour digit of 5 against this tile's left digit of 2 shows 5 - 2, never 2 -
                ' 5.
                If chiffre2d > chiffre1g Then
                    choix.chiffre1.Text = chiffre2d
                    choix.chiffre2.Text = chiffre1g
                Else
                    choix.chiffre1.Text = chiffre1g
                    choix.chiffre2.Text = chiffre2d
                End If
                choix.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int gives 1 or 2.
                ' That picks one of the two orders of the factors at random.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    choix.chiffre1.Text = chiffre2d
                    choix.chiffre2.Text = chiffre1g
                Else
                    choix.chiffre1.Text = chiffre1g
                    choix.chiffre2.Text = chiffre2d

                End If
                choix.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    choix.chiffre1.Text = chiffre2d
                    choix.chiffre2.Text = chiffre1g
                Else
                    choix.chiffre1.Text = chiffre1g
                    choix.chiffre2.Text = chiffre2d
                End If
                choix.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's left-edge digit chiffre3g with this tile's right
            ' digit chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    choix.chiffre3.Text = chiffre3g
                    choix.chiffre4.Text = chiffre1d
                    choix.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        choix.chiffre3.Text = chiffre3g
                        choix.chiffre4.Text = chiffre1d
                    Else
                        choix.chiffre3.Text = chiffre1d
                        choix.chiffre4.Text = chiffre3g
                    End If
                    choix.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        choix.chiffre3.Text = chiffre3g
                        choix.chiffre4.Text = chiffre1d
                    Else
                        choix.chiffre3.Text = chiffre1d
                        choix.chiffre4.Text = chiffre3g
                    End If
                    choix.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        choix.chiffre3.Text = chiffre3g
                        choix.chiffre4.Text = chiffre1d
                    Else
                        choix.chiffre3.Text = chiffre1d
                        choix.chiffre4.Text = chiffre3g
                    End If
                    choix.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's top-edge digit chiffre4h with this tile's bottom
            ' digit chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    choix.chiffre5.Text = chiffre4h
                    choix.chiffre6.Text = chiffre1b
                    choix.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        choix.chiffre5.Text = chiffre4h
                        choix.chiffre6.Text = chiffre1b
                    Else
                        choix.chiffre5.Text = chiffre1b
                        choix.chiffre6.Text = chiffre4h
                    End If
                    choix.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        choix.chiffre5.Text = chiffre4h
                        choix.chiffre6.Text = chiffre1b
                    Else
                        choix.chiffre5.Text = chiffre1b
                        choix.chiffre6.Text = chiffre4h
                    End If
                    choix.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        choix.chiffre5.Text = chiffre4h
                        choix.chiffre6.Text = chiffre1b
                    Else
                        choix.chiffre5.Text = chiffre1b
                        choix.chiffre6.Text = chiffre4h
                    End If
                    choix.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and its result. The result box is
            ' disabled so that nothing can be entered for it.
            If trd1 = 0 Then
                choix.chiffre3.Text = "/"
                choix.chiffre4.Text = "/"
                choix.resultat2.Text = "/"
                choix.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                choix.chiffre5.Text = "/"
                choix.chiffre6.Text = "/"
                choix.resultat3.Text = "/"
                choix.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole row, so a single pair has no
            ' separate total to enter.
            If trd1 = 0 And trh1 = 0 Then
                choix.total.Text = "/"
                choix.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets the prefix
            ' nombrechiffre followed by " x". Rows left empty keep their labels.
            If chiffremultiple = 1 Then
                choix.m1.Text = nombrechiffre & " x"
                choix.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    choix.m3.Text = nombrechiffre & " x"
                    choix.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    choix.m5.Text = nombrechiffre & " x"
                    choix.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If
        ' Phase 2 runs only when phase 1 did not snap. It looks for a placed tile directly to the
        ' right, whose left ("g") edge faces this tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is the placed tile's Left-30 at the same Top,
                                ' within 10 pixels. Example: a placed tile at Left 200 gives a
                                ' target of 170, so a drop at Left 164 (difference -6) snaps.
                                If ((triangle49_1.Top - ctrl.Top) <= 10 And (triangle49_1.Top - ctrl.Top) >= -10) And ((triangle49_1.Left - (ctrl.Left - 30)) <= 10 And (triangle49_1.Left - (ctrl.Left - 30)) >= -10) Then
                                    ' As in the right-neighbour check of phase 1, a left ("g")
                                    ' edge accepts only codes 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_1.Top = ctrl.Top
                                        triangle49_1.Left = ctrl.Left - 30
                                        triangle49_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and is not cleared anywhere in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile snapped, a placed tile exactly 30 pixels to its left must have a right
            ' ("d") edge with code 1 to 4. Its digit goes into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle49_1.Left - 30) = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour check is the same as in phase 1 and writes the same chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle49_1.Top + 53) = ctrl3.Top And triangle49_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check runs only when phase 1 did not snap, whether or not phase 2 did.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Phase 2's rows are paired from this tile's point of view. Row 1 is the right
            ' neighbour's digit chiffre2g against the right digit chiffre1d.
            If trg2 = 1 Then
                choix2 = New calculseul
                choix2.Show()
                If operation = 1 Then
                    choix2.chiffre1.Text = chiffre2g
                    choix2.chiffre2.Text = chiffre1d
                    choix2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        choix2.chiffre1.Text = chiffre2g
                        choix2.chiffre2.Text = chiffre1d
                    Else
                        choix2.chiffre1.Text = chiffre1d
                        choix2.chiffre2.Text = chiffre2g
                    End If
                    choix2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        choix2.chiffre1.Text = chiffre2g
                        choix2.chiffre2.Text = chiffre1d
                    Else
                        choix2.chiffre1.Text = chiffre1d
                        choix2.chiffre2.Text = chiffre2g
                    End If
                    choix2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        choix2.chiffre1.Text = chiffre2g
                        choix2.chiffre2.Text = chiffre1d
                    Else
                        choix2.chiffre1.Text = chiffre1d
                        choix2.chiffre2.Text = chiffre2g
                    End If
                    choix2.signe1.Text = ":"
                End If
                ' Row 2 is the left neighbour's right-edge digit chiffre3d against this tile's
                ' left digit chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        choix2.chiffre3.Text = chiffre3d
                        choix2.chiffre4.Text = chiffre1g
                        choix2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            choix2.chiffre3.Text = chiffre3d
                            choix2.chiffre4.Text = chiffre1g
                        Else
                            choix2.chiffre3.Text = chiffre1g
                            choix2.chiffre4.Text = chiffre3d
                        End If
                        choix2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            choix2.chiffre3.Text = chiffre3d
                            choix2.chiffre4.Text = chiffre1g
                        Else
                            choix2.chiffre3.Text = chiffre1g
                            choix2.chiffre4.Text = chiffre3d
                        End If
                        choix2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            choix2.chiffre3.Text = chiffre3d
                            choix2.chiffre4.Text = chiffre1g
                        Else
                            choix2.chiffre3.Text = chiffre1g
                            choix2.chiffre4.Text = chiffre3d
                        End If
                        choix2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 pairs the lower neighbour's top digit with the bottom digit 8, as in phase
                ' 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        choix2.chiffre5.Text = chiffre4h
                        choix2.chiffre6.Text = chiffre1b
                        choix2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            choix2.chiffre5.Text = chiffre4h
                            choix2.chiffre6.Text = chiffre1b
                        Else
                            choix2.chiffre5.Text = chiffre1b
                            choix2.chiffre6.Text = chiffre4h
                        End If
                        choix2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            choix2.chiffre5.Text = chiffre4h
                            choix2.chiffre6.Text = chiffre1b
                        Else
                            choix2.chiffre5.Text = chiffre1b
                            choix2.chiffre6.Text = chiffre4h
                        End If
                        choix2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            choix2.chiffre5.Text = chiffre4h
                            choix2.chiffre6.Text = chiffre1b
                        Else
                            choix2.chiffre5.Text = chiffre1b
                            choix2.chiffre6.Text = chiffre4h
                        End If
                        choix2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are marked "/" and disabled, with the same rules as
                ' phase 1's window.
                If trd2 = 0 Then
                    choix2.chiffre3.Text = "/"
                    choix2.chiffre4.Text = "/"
                    choix2.resultat2.Text = "/"
                    choix2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    choix2.chiffre5.Text = "/"
                    choix2.chiffre6.Text = "/"
                    choix2.resultat3.Text = "/"
                    choix2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    choix2.total.Text = "/"
                    choix2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    choix2.m1.Text = nombrechiffre & " x"
                    choix2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        choix2.m3.Text = nombrechiffre & " x"
                        choix2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        choix2.m5.Text = nombrechiffre & " x"
                        choix2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Phase 3 runs only when neither horizontal snap happened. It looks for a placed tile
        ' directly below, whose top ("h") edge faces this tile's bottom edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The target Top is the placed tile's Top minus 53, at the same
                                ' Left, within 10 pixels. Example: a placed tile at Top 300 and a
                                ' drop at Top 240 give (240-300)+53 = -7, so the tile snaps to Top
                                ' 247.
                                If ((triangle49_1.Top - ctrl.Top) + 53 <= 10 And (triangle49_1.Top - ctrl.Top) + 53 >= -10) And (triangle49_1.Left - ctrl.Left <= 10 And triangle49_1.Left - ctrl.Left >= -10) Then
                                    ' A top ("h") edge accepts only codes 1 and 4. Its digit goes
                                    ' into chiffre2h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle49_1.Top = ctrl.Top - 53
                                        triangle49_1.Left = ctrl.Left
                                        triangle49_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_1.Top = triangle49_2.Top
                                        triangle49_1.Left = triangle49_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the vertical snap, a placed tile exactly 30 pixels to the left must show a
            ' right-edge code of 1 to 4. Its digit becomes chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle49_1.Left - 30) = ctrl2.Left And triangle49_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed tile exactly 30 pixels to the right must show a left-edge code of 3 or 4.
            ' Its digit becomes chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle49_1.Left + 30) = ctrl3.Left And triangle49_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle49_1.Top = triangle49_2.Top
                                            triangle49_1.Left = triangle49_2.Left
                                            triangle49_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check runs only when neither horizontal phase snapped, whether or not
            ' phase 3 did.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_1.Top = ctrl4.Top And triangle49_1.Left = ctrl4.Left And ctrl4.Name <> "triangle49_1" Then
                                    triangle49_1.Enabled = True
                                    triangle49_1.Top = triangle49_2.Top
                                    triangle49_1.Left = triangle49_2.Left
                                    triangle49_1.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Row 1 of phase 3's window pairs the lower tile's top digit chiffre2h with this
            ' tile's bottom digit chiffre1b.
            If trg3 = 1 Then
                choix3 = New calculseul
                choix3.Show()
                If operation = 1 Then
                    choix3.chiffre1.Text = chiffre2h
                    choix3.chiffre2.Text = chiffre1b
                    choix3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        choix3.chiffre1.Text = chiffre2h
                        choix3.chiffre2.Text = chiffre1b
                    Else
                        choix3.chiffre1.Text = chiffre1b
                        choix3.chiffre2.Text = chiffre2h
                    End If
                    choix3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        choix3.chiffre1.Text = chiffre2h
                        choix3.chiffre2.Text = chiffre1b
                    Else
                        choix3.chiffre1.Text = chiffre1b
                        choix3.chiffre2.Text = chiffre2h
                    End If
                    choix3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        choix3.chiffre1.Text = chiffre2h
                        choix3.chiffre2.Text = chiffre1b
                    Else
                        choix3.chiffre1.Text = chiffre1b
                        choix3.chiffre2.Text = chiffre2h
                    End If
                    choix3.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with this tile's left digit chiffre1g, with the same
                ' ordering rules for each operation.
                If trd3 = 1 Then
                    If operation = 1 Then
                        choix3.chiffre3.Text = chiffre3d
                        choix3.chiffre4.Text = chiffre1g
                        choix3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            choix3.chiffre3.Text = chiffre3d
                            choix3.chiffre4.Text = chiffre1g
                        Else
                            choix3.chiffre3.Text = chiffre1g
                            choix3.chiffre4.Text = chiffre3d
                        End If
                        choix3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            choix3.chiffre3.Text = chiffre3d
                            choix3.chiffre4.Text = chiffre1g
                        Else
                            choix3.chiffre3.Text = chiffre1g
                            choix3.chiffre4.Text = chiffre3d
                        End If
                        choix3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            choix3.chiffre3.Text = chiffre3d
                            choix3.chiffre4.Text = chiffre1g
                        Else
                            choix3.chiffre3.Text = chiffre1g
                            choix3.chiffre4.Text = chiffre3d
                        End If
                        choix3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        choix3.chiffre5.Text = chiffre4h
                        choix3.chiffre6.Text = chiffre1b
                        choix3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            choix3.chiffre5.Text = chiffre4h
                            choix3.chiffre6.Text = chiffre1b
                        Else
                            choix3.chiffre5.Text = chiffre1b
                            choix3.chiffre6.Text = chiffre4h
                        End If
                        choix3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            choix3.chiffre5.Text = chiffre4h
                            choix3.chiffre6.Text = chiffre1b
                        Else
                            choix3.chiffre5.Text = chiffre1b
                            choix3.chiffre6.Text = chiffre4h
                        End If
                        choix3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            choix3.chiffre5.Text = chiffre4h
                            choix3.chiffre6.Text = chiffre1b
                        Else
                            choix3.chiffre5.Text = chiffre1b
                            choix3.chiffre6.Text = chiffre4h
                        End If
                        choix3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are marked "/" and disabled here too.
                If trd3 = 0 Then
                    choix3.chiffre3.Text = "/"
                    choix3.chiffre4.Text = "/"
                    choix3.resultat2.Text = "/"
                    choix3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    choix3.chiffre5.Text = "/"
                    choix3.chiffre6.Text = "/"
                    choix3.resultat3.Text = "/"
                    choix3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    choix3.total.Text = "/"
                    choix3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    choix3.m1.Text = nombrechiffre & " x"
                    choix3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        choix3.m3.Text = nombrechiffre & " x"
                        choix3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        choix3.m5.Text = nombrechiffre & " x"
                        choix3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter goes up by one for each successful drop, whichever phase snapped, and
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no phase snapped, the tile returns to triangle49_2's position. It was never
        ' disabled, so only its coordinates need resetting.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_1.Top = triangle49_2.Top
            triangle49_1.Left = triangle49_2.Left
        End If
    End Sub

End Class
