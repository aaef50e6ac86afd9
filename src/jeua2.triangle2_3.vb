' Handles a mouse-button release over the piece triangle2_3 on Panel1. A right-button release
' swaps it for triangle2_4; any other release tries to snap it next to a piece already placed.
' Three placements are tried in order, each only if the earlier ones found no anchor: 30 px right
' of an anchor, 30 px left of one, then 53 px above one. A neighbour is accepted only when the
' code read back from couleur after couleur_triangle() suits the touching side, and its number is
' read back after chiffrage(), so couleur1 and chiffre must be set just before those calls. A
' rejected colour or an exact overlap sends the piece back to triangle2_2's position and ends the
' handler; a success opens a calculseul window of number pairs and increments the piece counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button 2 is the right button in the VB mouse convention. It swaps in triangle2_4 at the same
    ''' moment and leaves before the flags below are reset, so a swap never snaps, opens a window or
    ''' counts.
    ''' </summary>
    Private Sub triangle2_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_3.MouseUpEvent
        If e.button = 2 Then
            triangle2_3.Visible = False
            triangle2_4.Visible = True
            triangle2_4.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A release of any other button except 2
        ' still runs all of the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release so results from an earlier drop can't leak in.
        ' The digit is the placement (1, 2 or 3); trgN marks that the anchor snap succeeded, trdN
        ' a matching neighbour beside the piece, and trhN a matching piece 53 px below it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers, each paired with the number on the facing side of a
        ' neighbour. chiffre1g faces a piece 30 px to its left, chiffre1d a piece 30 px to its
        ' right, and chiffre1b a piece 53 px below.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1b = 2

        ' Candidate anchors are triangle1_2 through triangle61_6, even suffixes only. For each
        ' built name, the inner For Each scans every control in Panel1 to find the one with that
        ' name, so a name with no control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed; this handler disables triangle2_3
                        ' itself when it snaps. The anchor's top must also lie more than one
                        ' triangle height above socle1's top. For example, socle1.Top 400 and
                        ' triangle1_1.Height 53 accept only anchors with Top under 347.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' "triangle12_4" gives the key "coul12_4d". The trailing letter picks
                            ' which side of the neighbour is looked up. couleur1 must be assigned
                            ' before couleur_triangle() is called, and couleur is read right
                            ' after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop snaps if it lies within ±10 px on both axes of the spot at
                            ' the anchor's top and 30 px to its right. Example: an anchor at Left
                            ' 100, Top 200 and a drop at Left 136, Top 195 give offsets 6 and -5,
                            ' so the piece snaps.
                            If ((triangle2_3.Top - ctrl.Top) <= 10 And (triangle2_3.Top - ctrl.Top) >= -10) And ((triangle2_3.Left - (ctrl.Left + 30)) <= 10 And (triangle2_3.Left - (ctrl.Left + 30)) >= -10) Then
                                ' Only colour codes 1 and 4 are accepted on this side. Any other
                                ' code rejects the whole drop at once, with no further anchors
                                ' scanned.
                                If couleur = 1 Or couleur = 4 Then
                                    ' The number key uses the same side suffix as the colour key,
                                    ' and chiffrage() leaves its result in chiffred, which is
                                    ' copied out immediately.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The piece snaps to the exact offset and is disabled, so the
                                    ' later scans see it as placed. The loops don't stop here, so
                                    ' any further candidate is measured from the snapped position.
                                    triangle2_3.Top = ctrl.Top
                                    triangle2_3.Left = ctrl.Left + 30
                                    triangle2_3.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A rejected drop goes back to triangle2_2's coordinates. Exit
                                    ' Sub skips the overlap guard, the calculation window and the
                                    ' counter.
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the position fixed, a disabled piece at exactly Left + 30 and the same Top (exact
        ' equality, no tolerance) is a neighbour. Its g side must carry colour 3 or 4; its number
        ' goes to chiffre3g and trd1 is set.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle2_3.Left + 30) = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so this
                                        ' rejection also re-enables it while sending it back to
                                        ' triangle2_2's position.
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, a disabled piece exactly 53 px lower at the same Left is checked. Its h side must
        ' carry colour 2 or 4; its number goes to chiffre4h and trh1 is set.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle2_3.Top + 53) = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        triangle2_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap guard: any disabled piece with an odd suffix (1, 3 or 5) at exactly the same Top
        ' and Left undoes the move. The name test excludes triangle2_3 itself, which has an odd
        ' suffix and is disabled at this spot after a snap. The guard runs even when trg1 is 0.
        For h = 1 To 61
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                triangle2_3.Enabled = True
                                triangle2_3.Top = triangle2_2.Top
                                triangle2_3.Left = triangle2_2.Left
                                triangle2_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a successful first placement opens the exercise window for it.
        If trg1 = 1 Then

            ' A new calculseul is created for every successful drop. Show is non-modal, so the
            ' handler goes on to fill the window's fields right after it appears.
            Dim calc = New calculseul
            calc.Show()
            ' operation chooses the sign: 1 is "+", 2 "-", 3 "x", 4 ":". The first row pairs the
            ' anchor's number chiffre2d with this piece's chiffre1g.
            If operation = 1 Then

                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first so the difference isn't negative.
                ' Example: chiffre2d 3 and chiffre1g 5 give "5 - 3". A tie takes the Else branch
                ' and puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g

                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' For multiplication the order is random. Rnd() is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2 with even odds. Randomize reseeds from the system
                ' timer before the draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, so chiffre2d 2 against chiffre1g 5
                ' shows "5 : 2".
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g

                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d

                End If
                calc.signe1.Text = ":"
            End If
            ' The second row (chiffre3, chiffre4, signe2) is filled only when the piece 30 px to
            ' the right matched. It pairs that piece's chiffre3g with this piece's chiffre1d,
            ' using the same per-operation ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' Ties again go to the Else branch, so chiffre1d is written first when both
                    ' numbers are equal.
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d

                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' The second row draws its own random order, independent of the first row's
                    ' draw.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d

                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row (chiffre5, chiffre6, signe3) is filled only when the piece below
            ' matched. It pairs chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b

                    Else

                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If
                    calc.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b

                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h

                    End If
                    calc.signe3.Text = ":"
                End If

            End If
            ' A row without a matched neighbour shows "/" in both number boxes and in its result
            ' box, and that result box is disabled.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With only the first row in use, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x"; for example, 3 gives "3 x". Rows marked "/" keep their m labels
            ' unchanged.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        ' The second placement is tried only when the first found no anchor. Here triangle2_3 goes
        ' 30 px to the left of the anchor and is matched against the anchor's g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred on ctrl.Left - 30, so an anchor at Left
                                ' 100 accepts drops with Left from 60 to 80 and Top within ±10 of
                                ' its own.
                                If ((triangle2_3.Top - ctrl.Top) <= 10 And (triangle2_3.Top - ctrl.Top) >= -10) And ((triangle2_3.Left - (ctrl.Left - 30)) <= 10 And (triangle2_3.Left - (ctrl.Left - 30)) >= -10) Then
                                    ' This side accepts codes 3 and 4, mirroring the 1 and 4
                                    ' accepted on the d side in the first placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle2_3.Top = ctrl.Top

                                        triangle2_3.Left = ctrl.Left - 30
                                        triangle2_3.Enabled = False
                                        trg2 = 1
                                        ' Only this placement sets gauche, and nothing in this
                                        ' handler sets it back to 0.
                                        gauche = 1

                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece placed, a disabled piece exactly 30 px further left is checked. Its d
            ' side must carry colour 1 or 4; its number goes to chiffre3d and trd2 is set.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_3.Left - 30) = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' The same rejection as in the first placement: the
                                            ' snapped piece is re-enabled and sent back to
                                            ' triangle2_2's position.
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A piece exactly 53 px below is checked on its h side, as in the first placement. It
            ' writes the same field chiffre4h, which is read only by the window of the placement
            ' that set it.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle2_3.Top + 53 = ctrl3.Top And triangle2_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard runs after the second placement, whether or not trg2 was set.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this window the first row pairs chiffre2g with chiffre1d (8), the second
            ' chiffre3d with chiffre1g (5), and the third chiffre4h with chiffre1b (2). Example:
            ' operation 2 with chiffre2g 9 shows "9 - 8".
            If trg2 = 1 Then

                Dim calc = New calculseul
                calc.Show()
                If operation = 1 Then

                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first for subtraction: chiffre2g 4 against chiffre1d 8 shows "8 - 4".
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' The same random order as in the first window; mul is overwritten by each
                    ' draw.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division follows the same larger-first rule as subtraction.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d

                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g

                    End If
                    calc.signe1.Text = ":"
                End If
                ' This row appears only when the left-hand neighbour matched during this
                ' placement.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' The third row uses trh2 and the shared chiffre4h, which was just set by this
                ' placement's check below.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Unused rows get the same "/" placeholders and disabled result boxes as in the
                ' first window.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The m labels are filled only for rows that hold numbers.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The third placement is tried only when neither side placement found an anchor.
        ' triangle2_3 goes 53 px above the anchor and is matched against the anchor's h side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 makes the expression zero at the target spot. Example:
                                ' an anchor at Top 300 and a drop at Top 250 give 250 - 300 + 53 =
                                ' 3, which is within ±10, so the piece snaps to Top 247.
                                If ((triangle2_3.Top - ctrl.Top + 53) <= 10 And (triangle2_3.Top - ctrl.Top + 53) >= -10) And ((triangle2_3.Left - ctrl.Left) <= 10 And (triangle2_3.Left - ctrl.Left) >= -10) Then
                                    ' Codes 2 and 4 are accepted on the h side, as in the checks
                                    ' for a piece below.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' The piece sits exactly one 53 px step above the anchor,
                                        ' at the same Left.
                                        triangle2_3.Top = ctrl.Top - 53

                                        triangle2_3.Left = ctrl.Left
                                        triangle2_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_3.Top = triangle2_2.Top
                                        triangle2_3.Left = triangle2_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A disabled piece exactly 30 px to the left is checked on its d side for colour 1 or
            ' 4; its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_3.Left - 30) = ctrl2.Left And triangle2_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A disabled piece exactly 30 px to the right is checked on its g side for colour 3 or
            ' 4. Both side checks set trd3.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle2_3.Left + 30) = ctrl3.Left And triangle2_3.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle2_3.Top = triangle2_2.Top
                                            triangle2_3.Left = triangle2_2.Left
                                            triangle2_3.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard runs after the third placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_3.Top = ctrl4.Top And triangle2_3.Left = ctrl4.Left And ctrl4.Name <> "triangle2_3" Then
                                    triangle2_3.Enabled = True
                                    triangle2_3.Top = triangle2_2.Top
                                    triangle2_3.Left = triangle2_2.Left
                                    triangle2_3.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This window's first row pairs the anchor's chiffre2h with chiffre1b (2). Example:
            ' operation 4 with chiffre2h 6 shows "6 : 2".
            If trg3 = 1 Then
                Dim calc = New calculseul
                calc.Show()
                If operation = 1 Then

                    calc.chiffre1.Text = chiffre2h
                    calc.chiffre2.Text = chiffre1b
                    calc.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b

                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h

                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b
                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calc.chiffre1.Text = chiffre2h
                        calc.chiffre2.Text = chiffre1b

                    Else
                        calc.chiffre1.Text = chiffre1b
                        calc.chiffre2.Text = chiffre2h

                    End If
                    calc.signe1.Text = ":"
                End If
                ' The second row is filled from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g

                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' The third row follows the same operator rules, reading chiffre4h and chiffre1b.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                        calc.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else

                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If
                        calc.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b
                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            calc.chiffre5.Text = chiffre4h
                            calc.chiffre6.Text = chiffre1b

                        Else
                            calc.chiffre5.Text = chiffre1b
                            calc.chiffre6.Text = chiffre4h

                        End If
                        calc.signe3.Text = ":"
                    End If

                End If
                ' Rows left unfilled show "/" placeholders with disabled result boxes, and the
                ' total is disabled when only the first row is used.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The m labels of filled rows carry nombrechiffre followed by " x", as in the
                ' other windows.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' No anchor in any placement sends the piece back to triangle2_2's position, with no
        ' window and no count.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_3.Top = triangle2_2.Top
            triangle2_3.Left = triangle2_2.Left
        End If
        ' Each successful placement adds exactly one to compteurtriangle, even when no neighbour
        ' matched, and compteur shows the running total. Drops ended early by a rejection or by
        ' the overlap guard never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
