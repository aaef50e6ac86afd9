' Handles the release of the triangle51_3 piece on Panel1 and decides whether it snaps beside a
' triangle already on the board. A right click swaps the piece for triangle51_4; any other release
' runs up to three phases in order: snap to the right of an anchor triangle, else to its left,
' else on top of it. Each phase first finds the anchor, then any touching neighbours. Every side
' check sets couleur1 before calling couleur_triangle and reads couleur afterwards; every number
' is read by setting chiffre, calling chiffrage and taking chiffred, chiffreg or chiffreh. A
' failed colour or occupancy check puts the piece back at triangle51_2's position and leaves at
' once. A successful snap opens a calculseul form whose rows pair each neighbour's number with the
' piece's own side numbers, and it raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each mouse release over triangle51_3. The outcome is left in shared state: the
    ''' trg/trd/trh flags, the chiffre operands, the piece's position and Enabled value, a new
    ''' calculseul form and the compteur label.
    ''' </summary>
    Private Sub triangle51_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_3.MouseUpEvent
        ' A right click swaps to the triangle51_4 control. The handler returns, so the searches
        ' below do not run.
        If e.button = 2 Then
            triangle51_3.Visible = False
            triangle51_4.Visible = True
            ' BringToFront raises triangle51_4 above its sibling controls in the z-order, so it is
            ' not hidden behind other pieces on Panel1.
            triangle51_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A middle-button release leaves it unchanged but
        ' still goes through the snap search below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on each release so that a result from an earlier drop cannot
        ' leak into this one. trgN marks that phase N found an anchor, trdN a side neighbour and
        ' trhN a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed numbers on this piece's own left, right and bottom sides. Each one
        ' becomes the second operand paired with a touching neighbour's side when the calculseul
        ' rows are filled.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1b = 5

        ' Phase 1 tries to put the piece immediately to the right of an anchor. Anchors are only
        ' the controls named triangle1_2 to triangle61_6 with an even suffix of 2, 4 or 6. That
        ' makes 183 names, and Panel1's controls are scanned once per name.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Matching is by Name, so a built name with no control on Panel1 just finds
                    ' nothing. A candidate must be disabled, which is the state this handler gives
                    ' the piece itself once it has snapped.
                    If ctrl.Name = triangle Then
                        ' Only disabled triangles that sit more than one triangle1_1 height above
                        ' socle1's top can serve as an anchor in this phase. The neighbour
                        ' searches further down have no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 gives "coul12_4d". The d suffix picks the anchor's
                            ' right side, which is the side the piece will touch. couleur is
                            ' evaluated for every disabled candidate, even before the position
                            ' test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A drop is accepted within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor at the same Top. For example, an anchor at Left
                            ' 120, Top 200 and a drop at Left 155, Top 195 gives offsets 5 and -5,
                            ' so the piece snaps to Left 150, Top 200.
                            If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left + 30) <= 10 And triangle51_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On an anchor's right side only colour codes 1 and 4 are allowed.
                                ' Any other code rejects the drop immediately, even if another
                                ' anchor later in the scan would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name left in chiffre. For a right
                                    ' side the number is taken from chiffred into chiffre2d, which
                                    ' becomes the first operand of the form's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle51_3.Top = ctrl.Top
                                    triangle51_3.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed for the Enabled
                                    ' = False tests used by the searches. It is also why the
                                    ' occupancy scan below must exclude triangle51_3 by name.
                                    triangle51_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece back to triangle51_2's
                                    ' position and ends the handler. No form opens and the counter
                                    ' is left unchanged.
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' Now that the piece sits at exact snapped coordinates, its right-hand neighbour is found
        ' by exact equality rather than the 10-pixel window. The neighbour must be a disabled
        ' triangle whose Left is the piece's Left plus 30, at the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side (g suffix) is the one touching the
                                ' piece's right side, and any code from 1 to 4 is accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle51_3.Left + 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second calculseul row, where it is
                                        ' paired with chiffre1d, the piece's own right-side
                                        ' number.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the piece, because it was
                                        ' disabled when it snapped to the anchor. Otherwise it
                                        ' would still pass the Enabled = False tests while sitting
                                        ' back at triangle51_2's spot.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        ' The neighbour below must be in the same column with a Top exactly 53 pixels lower. For
        ' example, a piece snapped at Top 200, Left 150 looks for a disabled triangle at Top 253,
        ' Left 150.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The lower neighbour's h side is read, and only codes 3 or 4
                                ' pass. On success chiffre4h is paired with the piece's bottom
                                ' number chiffre1b in row three.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' A bad code under the piece undoes the whole snap,
                                        ' including the anchor match, and re-enables the piece
                                        ' before leaving.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        triangle51_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        '----------------------case donne à gauche---------------------------------------
        For h = 1 To 61
            For i = 1 To 5 Step 2
                ' This occupancy scan covers the odd-suffix names triangle1_1 to triangle61_5. It
                ' runs even when phase 1 found no anchor, in which case the piece is compared at
                ' its raw drop coordinates.
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' If a disabled odd-suffix triangle already occupies exactly the
                            ' piece's spot, the drop is undone. triangle51_3 is excluded by name
                            ' because a successful snap has just disabled it at this very spot.
                            If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                ' Enabled is restored so the piece no longer counts as placed once
                                ' it is moved back to triangle51_2's position.
                                triangle51_3.Enabled = True
                                triangle51_3.Top = triangle51_2.Top
                                triangle51_3.Left = triangle51_2.Left
                                triangle51_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Only a successful phase-1 snap opens a calculseul form. Row one always holds the
        ' anchor's number and the piece's left number; rows two and three depend on the neighbours
        ' found.
        If trg1 = 1 Then

            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign: 1 for +, 2 for -, 3 for x and 4 for :. For any other value
            ' the operand and sign fields are not set here.
            If operation = 1 Then
                ' For addition the order is fixed, with the anchor's number first and the piece's
                ' left number second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so for numeric values the shown
                ' difference is not negative. For example, chiffre2d 3 against chiffre1g 4 shows 4
                ' - 3. Equal values take the Else branch, which produces the same text either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer. Int(2 * Rnd() + 1) is 1 or 2
                ' because Rnd returns a value from 0 up to but not including 1. For example, Rnd
                ' 0.7 gives Int(2.4) = 2, which puts the piece's number first. The order of a
                ' multiplication is thus a coin toss.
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
                ' Division uses the same larger-first rule as subtraction, so for numeric values
                ' the dividend shown is at least the divisor.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two is filled only when phase 1 found a right-hand neighbour. It pairs that
            ' neighbour's left number chiffre3g with the piece's right number chiffre1d under the
            ' same four rules.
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
                    ' Each multiplication row draws its own random order, so the rows of one form
                    ' can be ordered differently.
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
            ' Row three pairs the lower neighbour's h-side number chiffre4h with the piece's
            ' bottom number chiffre1b.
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

            ' A row with no neighbour shows "/" in both operand boxes and its result box. That
            ' result box is disabled, so it cannot take input.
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
            ' The total box is disabled only when both optional rows are missing, leaving row one
            ' as the only calculation on the form.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". For example, nombrechiffre 3 gives "3 x". Rows shown as "/" keep their m
            ' labels untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If


        ' Phase 2 runs only when phase 1 placed nothing. It tries to put the piece immediately to
        ' the left of an even-suffix anchor, using the same height limit above socle1.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor's left side (g) touches the piece, so any code
                                ' from 1 to 4 is allowed. The number lands in chiffre2g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is the same 10 pixels but centred on ctrl.Left - 30.
                                ' For example, an anchor at Left 120 and a drop at Left 85 gives
                                ' an offset of -5, and the piece snaps to Left 90.
                                If triangle51_3.Top - ctrl.Top <= 10 And triangle51_3.Top - ctrl.Top >= -10 And triangle51_3.Left - (ctrl.Left - 30) <= 10 And triangle51_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_3.Top = ctrl.Top
                                        triangle51_3.Left = ctrl.Left - 30
                                        triangle51_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side snap. This
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        ' A mismatch on the anchor's left side puts the piece back
                                        ' at triangle51_2's position and ends the handler.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The side neighbour now sits to the piece's left, at the piece's Left minus 30 and
            ' the same Top. Its right side (d) is read, and only codes 1 or 4 pass, the same rule
            ' phase 1 applies to right sides.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with the piece's left number
                                            ' chiffre1g in row two of this phase's form.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The search below the piece matches phase 1's but sets trh2. chiffre4h is shared by
            ' both phases, and they cannot both succeed in one call because phase 2 needs trg1 to
            ' be 0.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle51_3.Top + 53 = ctrl3.Top And triangle51_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This is the same occupancy scan over odd-suffix names, now after a left-side
            ' attempt. It also runs when phase 2 found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                    triangle51_3.Enabled = True
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' For a left-side snap, the anchor is on the piece's right. Row one therefore pairs
            ' the anchor's left number chiffre2g with the piece's right number chiffre1d, and row
            ' two pairs the left neighbour's chiffre3d with the piece's left number chiffre1g.
            If trg2 = 1 Then

                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger-first rule applies here too. For example, chiffre2g 7 against
                    ' chiffre1d 1 shows 7 - 1.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row two is written only when trd2 is 1. Otherwise the "/" block further down
                ' blanks it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the shared chiffre4h and chiffre1b, keyed on trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h

                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their result boxes disabled, as on the
                ' phase-1 form.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as the phase-1 form: m1 and m2 are
                ' always set, and the others only for rows that have a neighbour.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " " & "x"
                    calcul2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " " & "x"
                        calcul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " " & "x"
                        calcul2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If
        '----------------------case donne en bas---------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Phase 3 runs only when neither side snap succeeded. It tries to set the piece
            ' directly on top of an even-suffix anchor, 53 pixels above it in the same column.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's h side, which lies under the piece's bottom, is
                                ' read, and codes 3 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is 10 pixels around Top = ctrl.Top - 53 and Left =
                                ' ctrl.Left. For example, an anchor at Top 253, Left 120 and a
                                ' drop at Top 206, Left 115 give 206 - 253 + 53 = 6 and -5, so the
                                ' piece snaps to Top 200, Left 120.
                                If triangle51_3.Top - ctrl.Top + 53 <= 10 And triangle51_3.Top - ctrl.Top + 53 >= -10 And triangle51_3.Left - ctrl.Left <= 10 And triangle51_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h becomes row one's first operand and is paired
                                        ' with the piece's bottom number chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle51_3.Top = ctrl.Top - 53
                                        triangle51_3.Left = ctrl.Left
                                        triangle51_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch under the piece returns it to triangle51_2's
                                        ' position and ends the handler.
                                        triangle51_3.Top = triangle51_2.Top
                                        triangle51_3.Left = triangle51_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' With the piece resting on the anchor, a neighbour to its left is sought at Left - 30
            ' and the same Top, reading its d side with codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_3.Left - 30 = ctrl2.Left And triangle51_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' A neighbour to the right is then sought at Left + 30, reading its g side with codes
            ' 1 to 4. A hit stores chiffre3g and sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_3.Left + 30 = ctrl3.Left And triangle51_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle51_3.Top = triangle51_2.Top
                                            triangle51_3.Left = triangle51_2.Left
                                            triangle51_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The odd-suffix occupancy scan is repeated after the top-snap attempt. It runs
            ' whether or not phase 3 found an anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_3.Top = ctrl4.Top And triangle51_3.Left = ctrl4.Left And ctrl4.Name <> "triangle51_3" Then
                                    triangle51_3.Enabled = True
                                    triangle51_3.Top = triangle51_2.Top
                                    triangle51_3.Left = triangle51_2.Left
                                    triangle51_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The form for a top snap pairs chiffre2h with chiffre1b in row one, and chiffre3d
            ' with the piece's left number chiffre1g in row two.
            If trg3 = 1 Then

                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As in the other forms, Rnd picks 1 or 2 to decide which number of the
                    ' product is shown first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If

                ' Row two is filled when trd3 is 1, using the same four operation rules as before.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row three is filled only when trh3 is 1, with the same chiffre4h and chiffre1b
                ' pairing as the other forms.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Absent rows are blanked and their result boxes disabled. The total box follows
                ' when both are absent.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' When chiffremultiple is 1, the m labels of the present rows show nombrechiffre
                ' followed by " x".
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " " & "x"
                    calcul3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " " & "x"
                        calcul3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " " & "x"
                        calcul3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If

        End If

        ' The counter rises by one per accepted placement, whichever phase succeeded, and compteur
        ' shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' When no phase found an anchor, the piece goes back to triangle51_2's position. Paths
        ' that rejected a drop have already moved it there and left the handler before reaching
        ' this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_3.Top = triangle51_2.Top
            triangle51_3.Left = triangle51_2.Left
        End If

    End Sub

End Class
