' Handles the release of the draggable piece triangle41_1 on Panel1. On release it tries to snap
' the piece against an already placed piece with an even-suffixed name, then checks the pieces
' that would then touch its other sides, and on success opens a calculseul window with one
' arithmetic row per touching side. Three placements are tried in order, each only if the earlier
' ones found no anchor: to the right of an anchor (trg1), to its left (trg2), then above it
' (trg3). A colour mismatch or an occupied spot sends the piece back to triangle41_2's position
' and leaves through Exit Sub, so no window opens and compteurtriangle does not move. Colour and
' number lookups go through the shared fields couleur1/couleur with couleur_triangle and
' chiffre/chiffred/chiffreg/chiffreh with chiffrage, and the shared operation value picks each
' row's sign.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Mouse-up handler for triangle41_1. Its result is side effects only: the piece's final
    ''' position and Enabled state, an optional calculseul window, and the compteur label.
    ''' </summary>
    Private Sub triangle41_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_1.MouseUpEvent
        ' The ActiveX control reports buttons as small codes: 2 is the right button, 1 the left.
        If e.button = 2 Then

            ' A right release hides triangle41_1 and brings triangle41_2 forward. The placement
            ' checks below do not run on triangle41_1 afterwards.
            triangle41_1.Visible = False
            triangle41_2.Visible = True
            ' BringToFront puts triangle41_2 at the top of its parent's z-order so it is drawn
            ' over the placed pieces.
            triangle41_2.BringToFront()
            ' The right-click path leaves _mouseDown as it was and never reaches the placement
            ' logic.
            Exit Sub
        End If

        ' Any button code other than 2 reaches here; only 1 clears _mouseDown, and every other
        ' code still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Flags reset on each release: trgN marks that placement N found its anchor, trdN a side
        ' neighbour and trhN a neighbour below. They decide which window rows get numbers, which
        ' get "/", and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on triangle41_1's own sides, used as the second operand of each row:
        ' chiffre1g pairs with the piece touching its left, chiffre1d with the piece on its right,
        ' and chiffre1b with the piece below or, in the third placement, the anchor underneath.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1b = 1

        ' First placement. The names triangle1_2 to triangle61_6 are built with even suffixes only
        ' (2, 4, 6), so odd-suffixed pieces such as triangle41_1 never serve as anchors. Each name
        ' costs a full walk of Panel1.Controls, 183 walks per scan.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only pieces already placed (Enabled False) whose Top is more than one
                        ' triangle1_1 height above socle1's Top can anchor a drop; the neighbour
                        ' scans further down do not apply this height limit.
                        If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_4 gives "coul12_4d"; the length 12 just takes whatever
                            ' remains of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set just before this argument-less call and couleur is
                            ' tested just after it, so these shared fields are the call's only
                            ' link to the test that follows.
                            couleur_triangle()

                            ' Snap test: triangle41_1 must be within 10 on both axes of the slot
                            ' 30 to the right of ctrl. Example: ctrl at Left 200, Top 100 and the
                            ' piece dropped at Left 237, Top 95 gives 237 - 230 = 7 and 95 - 100 =
                            ' -5, both inside -10..10, so it snaps to Left 230, Top 100.
                            If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left + 30) <= 10 And triangle41_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side any couleur from 1 to 4 accepts the anchor; any
                                ' other value rejects the drop outright.
                                If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                    ' chiffre gets the same name string that was just tested for
                                    ' colour, and chiffred is read once chiffrage returns;
                                    ' chiffre2d keeps it for the window's first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap writes exact coordinates, which the neighbour scans
                                    ' rely on because they compare with = and no tolerance.
                                    ' Enabled = False puts the piece in the same state the scans
                                    ' look for in placed pieces.
                                    triangle41_1.Top = ctrl.Top
                                    triangle41_1.Left = ctrl.Left + 30
                                    triangle41_1.Enabled = False
                                    ' trg1 = 1 enables the neighbour scans and the first window,
                                    ' and stops the second and third placements from running.
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the piece goes back to triangle41_2's spot and
                                    ' the handler ends, so no window opens and the counter stays.
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' With an anchor found, look for a placed even-suffixed piece exactly 30 to the right at
        ' the same Top; its "g" value becomes the second row paired with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If (ctrl2.Enabled = False) Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' An exact match is enough here because the snap put triangle41_1
                                ' at a fixed offset from its anchor; a piece even one unit off is
                                ' ignored.
                                If triangle41_1.Left + 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                    ' Only colours 2 and 4 accept a neighbour on this side, a
                                    ' narrower set than the anchor test.
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        ' trd1 only marks that the second row will be filled;
                                        ' chiffre3g holds its number.
                                        trd1 = 1
                                    Else
                                        ' Re-enabling undoes the Enabled = False set by the snap,
                                        ' since a disabled piece is what these scans treat as
                                        ' placed.
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If


        ' Below check: a placed piece whose Top is exactly 53 greater at the same Left; only
        ' colours 1 and 4 accept it, and its "h" value pairs with chiffre1b in the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' Example: with triangle41_1 snapped at Top 100, Left 230, a
                                ' placed piece at Top 153, Left 230 qualifies and one at Top 152
                                ' does not.
                                If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        triangle41_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard over odd suffixes (1, 3, 5): if another placed odd-suffixed piece already
        ' sits exactly at triangle41_1's position, the drop is undone. It runs whether or not trg1
        ' is set and before the window is built, so a taken spot never opens one.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If (ctrl4.Enabled = False) Then
                            ' The name test keeps triangle41_1 from matching itself, since it has
                            ' an odd suffix and is disabled after a snap.
                            If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                triangle41_1.Enabled = True
                                triangle41_1.Top = triangle41_2.Top
                                triangle41_1.Left = triangle41_2.Left
                                triangle41_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Exercise window for the first placement, built only after every check above passed. The
        ' first row pairs the anchor's chiffre2d with chiffre1g; operation picks the sign, 1 "+",
        ' 2 "-", 3 "x", 4 ":", and any other value writes nothing to that row.
        If trg1 = 1 Then
            ' A new calculseul is created and shown for each accepted drop, then its fields are
            ' filled in while it is already visible.
            Dim calcul2 As New calculseul
            calcul2.Show()
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2d
                calcul2.chiffre2.Text = chiffre1g
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction writes the operand that compares greater first, so 3 and 1 become 3
                ' - 1 whichever side held the 3; on a tie the Else branch runs and both orders
                ' read the same.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g

                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2 with even odds; for example Rnd 0.7 gives Int(2.4) = 2 and the operands are
                ' swapped. Randomize with no argument reseeds from the system timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g
                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same rule as subtraction, operand that compares greater first;
                ' whether it divides evenly is not checked here.
                If chiffre2d > chiffre1g Then
                    calcul2.chiffre1.Text = chiffre2d
                    calcul2.chiffre2.Text = chiffre1g

                Else
                    calcul2.chiffre1.Text = chiffre1g
                    calcul2.chiffre2.Text = chiffre2d
                End If
                calcul2.signe1.Text = ":"

            End If
            ' Second row: the right-hand neighbour's chiffre3g against chiffre1d, with the same
            ' per-operation ordering rules.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul2.chiffre3.Text = chiffre3g
                    calcul2.chiffre4.Text = chiffre1d
                    calcul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul2.chiffre3.Text = chiffre3g
                        calcul2.chiffre4.Text = chiffre1d
                    Else
                        calcul2.chiffre3.Text = chiffre1d
                        calcul2.chiffre4.Text = chiffre3g
                    End If
                    calcul2.signe2.Text = ":"

                End If
            End If
            ' Third row: the piece below, chiffre4h against chiffre1b.
            If trh1 = 1 Then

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

            ' A row with no partner shows "/" in its operands and answer box, and resultat2 or
            ' resultat3 is disabled so only rows coming from a touching side can be answered.
            If trd1 = 0 Then
                calcul2.chiffre3.Text = "/"
                calcul2.chiffre4.Text = "/"
                calcul2.resultat2.Text = "/"
                calcul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul2.chiffre5.Text = "/"
                calcul2.chiffre6.Text = "/"
                calcul2.resultat3.Text = "/"
                calcul2.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, leaving the first row
            ' alone to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul2.total.Text = "/"
                calcul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operand labels show nombrechiffre
            ' followed by " x", for example "3 x"; the first row always counts as active and the
            ' others follow trd1 and trh1.
            If chiffremultiple = 1 Then
                calcul2.m1.Text = nombrechiffre & " x"
                calcul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul2.m3.Text = nombrechiffre & " x"
                    calcul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul2.m5.Text = nombrechiffre & " x"
                    calcul2.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second placement, tried only when the first found no anchor: triangle41_1 lands 30 to
        ' the left of an even-suffixed anchor and reads the anchor's "g" value.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same tolerance of 10, now around ctrl.Left - 30: an anchor at
                                ' Left 200 accepts drops with Left from 160 to 180 and snaps the
                                ' piece to 170.
                                If triangle41_1.Top - ctrl.Top <= 10 And triangle41_1.Top - ctrl.Top >= -10 And triangle41_1.Left - (ctrl.Left - 30) <= 10 And triangle41_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only colours 2 and 4 accept the anchor on this side.
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_1.Top = ctrl.Top
                                        triangle41_1.Left = ctrl.Left - 30
                                        triangle41_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, is not read in
                                        ' this handler, and is not cleared by the reset at the
                                        ' top.
                                        gauche = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Left neighbour for the second placement: a placed piece exactly 30 to the left, any
            ' colour 1 to 4, whose "d" value pairs with chiffre1g in the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If

            ' Piece-below check, the same as in the first placement but recording trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle41_1.Top + 53 = ctrl3.Top And triangle41_1.Left = ctrl3.Left Then
                                        If (couleur = 1 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as in the first placement, again run before any window is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If (ctrl4.Enabled = False) Then
                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then
                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Window for the second placement: the anchor's chiffre2g against chiffre1d in the
            ' first row, then chiffre3d against chiffre1g and chiffre4h against chiffre1b, with
            ' the same sign and ordering rules.
            If trg2 = 1 Then
                Dim calcul1 As New calculseul
                calcul1.Show()
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d

                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' For multiplication the operand order is again a coin toss; the product is
                    ' the same either way.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The operand that compares greater goes first, as in the first window.
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b

                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If

                ' Rows without a partner are blanked with "/" and their answer boxes disabled, as
                ' in the first window.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                ' The nombrechiffre labels follow trd2 and trh2 here.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement, only when neither side placement found an anchor: triangle41_1 sits 53
        ' above an even-suffixed anchor and reads the anchor's "h" value.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()

                                ' The +53 moves the target up one row: an anchor at Top 153
                                ' accepts drops with Top from 90 to 110 and snaps the piece to
                                ' 100, with Left within 10 of ctrl.Left.
                                If triangle41_1.Top - ctrl.Top + 53 <= 10 And triangle41_1.Top - ctrl.Top + 53 >= -10 And triangle41_1.Left - ctrl.Left <= 10 And triangle41_1.Left - ctrl.Left >= -10 Then

                                    ' Colours 1 and 4 accept, the same pair used for the
                                    ' piece-below checks.
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        triangle41_1.Top = ctrl.Top - 53
                                        triangle41_1.Left = ctrl.Left
                                        triangle41_1.Enabled = False
                                        ' trg3 = 1 enables the neighbour scans and the third
                                        ' window.
                                        trg3 = 1
                                    Else
                                        triangle41_1.Top = triangle41_2.Top
                                        triangle41_1.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour for the third placement: a placed piece exactly 30 to the left, any
            ' colour 1 to 4, whose "d" value is stored in chiffre3d with trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle41_1.Left - 30 = ctrl2.Left And triangle41_1.Top = ctrl2.Top Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If


            ' Right neighbour for the third placement: a placed piece exactly 30 to the right,
            ' accepted only for colours 2 and 4; a mismatch sends the piece back like the other
            ' checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle41_1.Left + 30 = ctrl3.Left And triangle41_1.Top = ctrl3.Top Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle41_1.Top = triangle41_2.Top
                                            triangle41_1.Left = triangle41_2.Left
                                            triangle41_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' Overlap guard again: another odd-suffixed piece already at the snapped spot undoes
            ' the drop.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If (ctrl4.Enabled = False) Then

                                If triangle41_1.Top = ctrl4.Top And triangle41_1.Left = ctrl4.Left And ctrl4.Name <> "triangle41_1" Then

                                    triangle41_1.Enabled = True
                                    triangle41_1.Top = triangle41_2.Top
                                    triangle41_1.Left = triangle41_2.Left
                                    triangle41_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third placement: the anchor underneath gives chiffre2h, paired with
            ' chiffre1b in the first row, and the second row uses chiffre3d against chiffre1g.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the operand that compares greater first.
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

                ' Rows without a partner are blanked and disabled as in the other windows.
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
        ' The counter goes up once per accepted drop, however many rows the window has; every Exit
        ' Sub above returns before this point, so rejected drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no attachment the piece returns to triangle41_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_1.Top = triangle41_2.Top
            triangle41_1.Left = triangle41_2.Left
        End If
    End Sub


End Class
