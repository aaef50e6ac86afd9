' Drop handling for the single tile triangle6_3, working on a board of tiles in Panel1 that share
' their state through form-level fields. On release it tries three anchoring modes in a fixed
' order against tiles already placed: next to an anchor on its right, next to one on its left, and
' above one. Each mode is gated by the couleur value tested after couleur_triangle runs on a key
' built in couleur1. Once the tile has snapped, it probes the new spot for further neighbours and
' for exact overlaps with odd-suffix tiles, gathering numbers through chiffrage. Those numbers,
' each paired with one of this tile's own constants, fill a new calculseul window whose signs
' follow operation.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Release handler for triangle6_3. A right release swaps it for triangle6_4. Every other
    ''' release then tries to dock the tile against tiles already placed on Panel1. On success it
    ''' opens a calculseul window and raises the placed-tile counter. A refused or blocked dock puts
    ''' the tile back at triangle6_2's position.
    ''' </summary>
    Private Sub triangle6_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_3.MouseUpEvent
        ' Button code 2 swaps to triangle6_4 and skips docking entirely. BringToFront makes the
        ' swapped tile draw above any overlapping controls in Panel1.
        If e.button = 2 Then
            triangle6_3.Visible = False
            triangle6_4.Visible = True
            triangle6_4.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other code except 2 still runs all the docking
        ' logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are form fields, not locals, so every release must zero them. The later
        ' modes run only when trg1, trg2 and trg3 are still 0, so stale values from an earlier
        ' drop would skip them or open a window for the wrong mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own numbers, one per suffix used below. Every pair shown in calculseul uses
        ' one of them as the fixed partner, for example the anchor's chiffre2d against chiffre1g =
        ' 5.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 8
        ' First mode: every name triangle{1..61}_{2,4,6} is looked up. Only disabled controls
        ' count, matching how a successful drop disables the tile. The anchor must also have its
        ' Top above socle1.Top minus one tile height.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 6 and b = 4 give "triangle6_4".
                triangle = "triangle" & a & "_" & b
                ' Every name is searched over all of Panel1's controls, and the scan doesn't stop
                ' at a hit. A second anchor in range is therefore tested against the position the
                ' first one snapped to.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". A
                            ' length of 12 covers the longest suffix, such as "61_6".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so couleur1 must be
                            ' assigned first. Every scan below repeats this pairing.
                            couleur_triangle()
                            ' The drop is accepted within 10 px on both axes of the spot 30 px
                            ' right of the anchor. For an anchor at Left 100, Top 200, the tile's
                            ' Left must be 120..140 and its Top 190..210; it then snaps to (130,
                            ' 200).
                            If triangle6_3.Top - ctrl.Top <= 10 And triangle6_3.Top - ctrl.Top >= -10 And triangle6_3.Left - (ctrl.Left + 30) <= 10 And triangle6_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 accept this mode. Code 4 is accepted by every
                                ' colour test in this handler, so it matches any position.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre reuses couleur1's key so chiffrage reads the same
                                    ' anchor entry. Its result is taken from chiffred and kept in
                                    ' chiffre2d for row 1 of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly, so the later neighbour tests can use
                                    ' exact equality at offsets of 30 and 53 px. Disabling the
                                    ' tile marks it as placed for scans run by other tiles.
                                    triangle6_3.Top = ctrl.Top
                                    triangle6_3.Left = ctrl.Left + 30
                                    triangle6_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour code within range aborts the whole release.
                                    ' The tile goes back to triangle6_2's position and no window
                                    ' or counter change follows.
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
        ' Runs only after an anchor was found. It looks for a placed tile exactly 30 px right of
        ' the snapped tile at the same Top. Exact equality works because placed tiles always sit
        ' on snapped offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is read through its g key, with codes 2 or 4
                                ' accepted. Its number goes to chiffre3g for row 2.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a tile snapped at Left 130 has this neighbour only
                                ' at Left 160 with the same Top.
                                If triangle6_3.Left + 30 = ctrl2.Left And triangle6_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour also rejects the drop. Enabled
                                        ' is restored because the tile was disabled when it
                                        ' snapped.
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
        ' Same probe below the tile: a placed tile whose Top is exactly 53 px lower at the same
        ' Left is read through its h key. Codes 3 or 4 accept it, feeding chiffre4h and trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With the tile at Top 200, only a neighbour at Top 253 qualifies.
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
        ' Checks for exact overlap with disabled odd-suffix tiles (triangle{1..61}_{1,3,5}),
        ' whether or not an anchor was found. The name test stops the tile from matching itself,
        ' since h = 6, i = 3 produces "triangle6_3", which always shares its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle6_3.Top = ctrl4.Top And triangle6_3.Left = ctrl4.Left And ctrl4.Name <> "triangle6_3" Then
                                ' An exact overlap returns the tile to triangle6_2's position and
                                ' re-enables it, undoing the disable from the snap. The early exit
                                ' means no window opens and the counter stays unchanged.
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
        ' Builds the exercise window. Row 1 pairs the anchor's number with this tile's, row 2 uses
        ' the right neighbour and row 3 the tile below. calculseul is shown first and filled
        ' afterwards.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 '+', 2 '-', 3 'x', 4 ':'. Any other value leaves row 1
            ' with calculseul's own default texts.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 9 against
                ' chiffre1g = 5 the row reads 9 - 5, while chiffre2d = 3 reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds from the system timer. Rnd is in [0, 1), so 2 * Rnd() + 1 is in
                ' [1, 3) and Int gives 1 or 2, which picks the order of the factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule, so values 2 and 5 are shown as 5 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' this tile's chiffre1d, using the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 likewise needs the tile below and pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its answer box, and that
            ' box is disabled so it can't be filled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are missing, so a single extra row
            ' keeps it active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each row in use gets the prefix nombrechiffre & " x" on
            ' both operands. For example, nombrechiffre = 3 makes m1 read "3 x". Rows shown as "/"
            ' keep their labels untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second mode, tried only when the first found no anchor. The tile goes 30 px left of the
        ' anchor and is checked against the anchor's g key with codes 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For an anchor at Left 100, Top 200, the accepted range is Left
                                ' 60..80 and Top 190..210, and the tile snaps to (70, 200).
                                If triangle6_3.Top - ctrl.Top <= 10 And triangle6_3.Top - ctrl.Top >= -10 And triangle6_3.Left - (ctrl.Left - 30) <= 10 And triangle6_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's number is kept in chiffre2g. gauche is
                                        ' raised only in this mode.
                                        chiffre2g = chiffreg
                                        triangle6_3.Top = ctrl.Top
                                        triangle6_3.Left = ctrl.Left - 30
                                        triangle6_3.Enabled = False
                                        trg2 = 1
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
            ' Probes for a tile exactly 30 px further left at the same Top. It is read through its
            ' d key with codes 1 or 4, and feeds chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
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
            ' Same downward probe as in the first mode. It writes the shared chiffre4h field and
            ' sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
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
            ' Same overlap check as after the first mode. It also runs when this mode found no
            ' anchor, in which case the tile sits where it was dropped.
            For h = 1 To 61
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
            ' Row 1 now pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4h with chiffre1b. Signs, ordering and "/" filling follow the
            ' first mode's window.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = ":"
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The prefixes follow trd2 and trh2 here, so only rows actually filled in this
                ' mode get them.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third mode, only when neither side matched. The anchor must lie about 53 px below the
        ' tile at the same Left and is checked through its h key with codes 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Rearranged, the test is |tile.Top - (anchor.Top - 53)| <= 10. An
                                ' anchor at Top 253, Left 100 accepts Top 190..210 and Left
                                ' 90..110, and the tile snaps to (100, 200).
                                If triangle6_3.Top - ctrl.Top + 53 <= 10 And triangle6_3.Top - ctrl.Top + 53 >= -10 And triangle6_3.Left - ctrl.Left <= 10 And triangle6_3.Left - ctrl.Left >= -10 Then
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
            ' Probes for a tile exactly 30 px left of the snapped position, read through its d key
            ' with codes 1 or 4. It keeps chiffred in chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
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
            ' Probes for a tile exactly 30 px to the right at the same Top, tested with codes 2 or
            ' 4. On a match it keeps chiffreg in chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle6_3.Left + 30 = ctrl3.Left And triangle6_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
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
            ' Overlap check for the third mode. The rules are the same as in the earlier modes.
            For h = 1 To 61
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
            ' Row 1 pairs chiffre2h with chiffre1b. Rows 2 and 3 depend on trd3 and trh3, using
            ' chiffre3d and chiffre4h.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Rows not reached are shown as "/" and disabled, as in the other modes. The total
                ' is disabled only when both are absent.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Reached with no anchor in any mode, so the tile returns to triangle6_2's position.
        ' Rejections above already did this and exited early.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_3.Top = triangle6_2.Top
            triangle6_3.Left = triangle6_2.Left
        End If
        ' At most one of these flags can be 1, because each mode runs only after the earlier ones
        ' found nothing. The counter therefore rises by exactly one per placed drop, and compteur
        ' shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
