' Handles the release of the draggable triangle piece triangle61_4 in Panel1. It decides whether
' the piece attaches to an already placed piece and, if so, fills a new calculseul form with
' number pairs and operator signs. The drop is tried in a fixed order: against a placed piece on
' its left, then on its right, then above it. The first path whose anchor lies within 10 pixels
' snaps the piece and disables it, and the two other neighbours at the snapped spot are then read.
' Side values pass through form-level fields: couleur_triangle is called after couleur1 is set and
' chiffrage after chiffre is set, and couleur and chiffreg/chiffred/chiffreb are read right after
' each call. A rejected drop sends the piece back to triangle61_1's position, and an accepted one
' raises the placed-piece counter.
Partial Public Class seul
    Inherits Form

    Private Sub triangle61_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_4.MouseUpEvent
        ' Button 2 is the right button. The piece is hidden, and triangle61_5 is shown in its
        ' place and raised above the others. The placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle61_4.Visible = False
            triangle61_5.Visible = True
            triangle61_5.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; any other non-right button, such as the middle one,
        ' still runs all the placement checks below without clearing it.
        If e.button = 1 Then

            _mouseDown = False
        End If
        ' These flags are form-level fields, so they are reset on every release. trg1/trd1/trh1
        ' belong to the left-anchor path, trg2/trd2/trh2 to the right-anchor path and
        ' trg3/trd3/trh3 to the above-anchor path; each becomes 1 once that neighbour is found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed side values of this piece. The code pairs the g value 6 with a neighbour on the
        ' left, the d value 1 with a neighbour on the right and the h value 5 with the piece
        ' above, in all three form-filling blocks.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 5

        ' Path 1 looks for a placed piece on the left. Only odd-suffixed controls (_1, _3, _5) are
        ' scanned, so triangle61_4 itself never matches. Each name is found by a full pass over
        ' Panel1.Controls, so the work is 61 x 3 passes over every control.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece that is already placed. The height test accepts
                        ' only drops whose top is more than one piece height above socle1's top,
                        ' so drops over the base area never attach.
                        If ctrl.Enabled = False And triangle61_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d". The d key is the one every scan in
                            ' this method uses for a placed piece sitting to the left of the
                            ' dropped one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the test below relies on
                            ' couleur_triangle having set it from couleur1. The call runs for
                            ' every placed piece, even ones too far away to matter.
                            couleur_triangle()
                            ' Snap window: within 10 pixels vertically of the placed piece and
                            ' within 10 pixels of a spot 30 pixels to its right. Example: ctrl at
                            ' Left 100, Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7
                            ' and 195 - 200 = -5, both inside, so the piece snaps to Left 130, Top
                            ' 200.
                            If triangle61_4.Top - ctrl.Top <= 10 And triangle61_4.Top - ctrl.Top >= -10 And (triangle61_4.Left - (ctrl.Left + 30) <= 10 And triangle61_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 lets this side take a neighbour. Any other
                                ' value on a piece close enough rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle61_4.Top = ctrl.Top
                                    triangle61_4.Left = ctrl.Left + 30
                                    ' The loop keeps going after the snap, so later placed pieces
                                    ' are compared against the snapped position. Being disabled
                                    ' also makes this piece count as placed for later scans.
                                    triangle61_4.Enabled = False
                                    ' trg1 = 1 gates the neighbour scans, the form and the counter
                                    ' below, and keeps paths 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' The piece is still enabled at this point, so moving it back
                                    ' is enough. All flags are still 0, and neither the form nor
                                    ' the counter is touched.
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, neighbours are matched by exact coordinates: here, a placed
        ' piece 30 pixels to the right on the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key is the one used for a placed piece to the right of the
                                ' dropped one.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_4.Left + 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                    ' Every couleur from 1 to 4 is accepted here; any other value
                                    ' rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so it is re-enabled
                                        ' as well as moved back. Flags set so far have no effect,
                                        ' because the method exits before the form and counter
                                        ' steps.
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour: a placed piece exactly 53 pixels higher at the same Left, read through
        ' its b key. Only couleur 2 or 4 accepts it.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 is the vertical step between rows, used by every above and
                                ' below test in this method.
                                If triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is shared with path 2. The two paths never
                                        ' both run, because path 2 starts only when trg1 is 0.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        triangle61_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on the even-suffixed controls (_2, _4, _6): a placed one at exactly the
        ' piece's position rejects the drop. It runs even when no anchor was found. The name test
        ' stops the now-disabled triangle61_4 from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                triangle61_4.Enabled = True
                                triangle61_4.Top = triangle61_1.Top
                                triangle61_4.Left = triangle61_1.Left
                                triangle61_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is created only after every rejection check has passed, and each accepted drop
        ' opens its own new calculseul instance.
        If trg1 = 1 Then
            Dim cseul As New calculseul
            cseul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign. 1 is addition with the neighbour value first; 2
            ' (subtraction) and 4 (division) put the larger value first; 3 (multiplication) uses a
            ' random order. Any other value leaves row 1 unfilled.
            If operation = 1 Then
                cseul.chiffre1.Text = chiffre2d
                cseul.chiffre2.Text = chiffre1g
                cseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example for operation 2: chiffre2d 3 and chiffre1g 6 give 3 > 6 false, so the
                ' row reads 6 - 3. On a tie, the piece's own value goes first.
                If chiffre2d > chiffre1g Then
                    cseul.chiffre1.Text = chiffre2d
                    cseul.chiffre2.Text = chiffre1g
                Else
                    cseul.chiffre1.Text = chiffre1g
                    cseul.chiffre2.Text = chiffre2d
                End If
                cseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' equal chance. 1 keeps the neighbour value first and 2 swaps the pair. Randomize
                ' reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    cseul.chiffre1.Text = chiffre2d
                    cseul.chiffre2.Text = chiffre1g
                Else
                    cseul.chiffre1.Text = chiffre1g
                    cseul.chiffre2.Text = chiffre2d
                End If
                cseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    cseul.chiffre1.Text = chiffre2d
                    cseul.chiffre2.Text = chiffre1g
                Else
                    cseul.chiffre1.Text = chiffre1g
                    cseul.chiffre2.Text = chiffre2d
                End If
                cseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g value with the piece's d value and is filled
            ' only when that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    cseul.chiffre3.Text = chiffre3g
                    cseul.chiffre4.Text = chiffre1d
                    cseul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        cseul.chiffre3.Text = chiffre3g
                        cseul.chiffre4.Text = chiffre1d
                    Else
                        cseul.chiffre3.Text = chiffre1d
                        cseul.chiffre4.Text = chiffre3g
                    End If
                    cseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cseul.chiffre3.Text = chiffre3g
                        cseul.chiffre4.Text = chiffre1d
                    Else
                        cseul.chiffre3.Text = chiffre1d
                        cseul.chiffre4.Text = chiffre3g
                    End If
                    cseul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        cseul.chiffre3.Text = chiffre3g
                        cseul.chiffre4.Text = chiffre1d
                    Else
                        cseul.chiffre3.Text = chiffre1d
                        cseul.chiffre4.Text = chiffre3g
                    End If
                    cseul.signe2.Text = ":"

                End If

            End If

            ' Row 3 pairs the above piece's b value with the piece's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    cseul.chiffre5.Text = chiffre4b
                    cseul.chiffre6.Text = chiffre1h
                    cseul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        cseul.chiffre5.Text = chiffre4b
                        cseul.chiffre6.Text = chiffre1h
                    Else
                        cseul.chiffre5.Text = chiffre1h
                        cseul.chiffre6.Text = chiffre4b
                    End If
                    cseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cseul.chiffre5.Text = chiffre4b
                        cseul.chiffre6.Text = chiffre1h
                    Else
                        cseul.chiffre5.Text = chiffre1h
                        cseul.chiffre6.Text = chiffre4b
                    End If
                    cseul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        cseul.chiffre5.Text = chiffre4b
                        cseul.chiffre6.Text = chiffre1h
                    Else
                        cseul.chiffre5.Text = chiffre1h
                        cseul.chiffre6.Text = chiffre4b
                    End If
                    cseul.signe3.Text = ":"

                End If

            End If

            ' A missing neighbour's row shows "/" and its result field is disabled, so only rows
            ' with a real pair can be answered.
            If trd1 = 0 Then

                cseul.chiffre3.Text = "/"
                cseul.chiffre4.Text = "/"
                cseul.resultat2.Text = "/"
                cseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                cseul.chiffre5.Text = "/"
                cseul.chiffre6.Text = "/"
                cseul.resultat3.Text = "/"
                cseul.resultat3.Enabled = False
            End If
            ' total is disabled only when the anchor row is the sole pair.
            If trd1 = 0 And trh1 = 0 Then
                cseul.total.Text = "/"
                cseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, filled rows get nombrechiffre followed by " x" in their
            ' labels; rows for missing neighbours keep their labels. m1 and m2 are always set,
            ' because the anchor row exists here.
            If chiffremultiple = 1 Then
                cseul.m1.Text = nombrechiffre & " x"

                cseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    cseul.m3.Text = nombrechiffre & " x"
                    cseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    cseul.m5.Text = nombrechiffre & " x"
                    cseul.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Path 2 runs only when path 1 found no anchor. The placed piece must sit to the right, so
        ' the target spot is 30 pixels left of it, and its g side faces the drop.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100 puts the target at Left 70. A drop at
                                ' Left 62 gives 62 - 70 = -8, inside the window, so the piece
                                ' snaps to 70.
                                If triangle61_4.Top - ctrl.Top <= 10 And triangle61_4.Top - ctrl.Top >= -10 And (triangle61_4.Left - (ctrl.Left - 30) <= 10 And triangle61_4.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Unlike path 1, any couleur from 1 to 4 accepts the anchor
                                    ' here.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_4.Top = ctrl.Top
                                        triangle61_4.Left = ctrl.Left - 30
                                        triangle61_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this method.
                                        gauche = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Path 2's second neighbour is on the left, 30 pixels back, read through its d key and
            ' accepted only with couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality works because the piece was snapped to the
                                    ' anchor's Top. A neighbour even one pixel off is not counted.
                                    If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The above neighbour uses the same 53-pixel rule, b key and couleur 2 or 4 test as in
            ' path 1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle61_4.Top - 53 = ctrl3.Top And triangle61_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap rejection as in path 1, now applied at the path 2 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                    triangle61_4.Enabled = True
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    triangle61_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In path 2's form, row 1 pairs the right anchor's g value with the piece's d value.
            ' Row 2 pairs the left neighbour's d value with the piece's g value, and row 3 uses
            ' the piece above.
            If trg2 = 1 Then
                Dim cseul1 As New calculseul
                cseul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    cseul1.chiffre1.Text = chiffre2g
                    cseul1.chiffre2.Text = chiffre1d
                    cseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        cseul1.chiffre1.Text = chiffre2g
                        cseul1.chiffre2.Text = chiffre1d
                    Else
                        cseul1.chiffre1.Text = chiffre1d
                        cseul1.chiffre2.Text = chiffre2g
                    End If
                    cseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same one-or-two draw as in path 1 decides which value is written first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cseul1.chiffre1.Text = chiffre2g
                        cseul1.chiffre2.Text = chiffre1d

                    Else
                        cseul1.chiffre1.Text = chiffre1d
                        cseul1.chiffre2.Text = chiffre2g

                    End If
                    cseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        cseul1.chiffre1.Text = chiffre2g
                        cseul1.chiffre2.Text = chiffre1d
                    Else
                        cseul1.chiffre1.Text = chiffre1d
                        cseul1.chiffre2.Text = chiffre2g
                    End If
                    cseul1.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        cseul1.chiffre3.Text = chiffre3d
                        cseul1.chiffre4.Text = chiffre1g
                        cseul1.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cseul1.chiffre3.Text = chiffre3d
                            cseul1.chiffre4.Text = chiffre1g
                        Else
                            cseul1.chiffre3.Text = chiffre1g
                            cseul1.chiffre4.Text = chiffre3d
                        End If
                        cseul1.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cseul1.chiffre3.Text = chiffre3d
                            cseul1.chiffre4.Text = chiffre1g

                        Else
                            cseul1.chiffre3.Text = chiffre1g
                            cseul1.chiffre4.Text = chiffre3d

                        End If
                        cseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cseul1.chiffre3.Text = chiffre3d
                            cseul1.chiffre4.Text = chiffre1g
                        Else
                            cseul1.chiffre3.Text = chiffre1g
                            cseul1.chiffre4.Text = chiffre3d
                        End If
                        cseul1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        cseul1.chiffre5.Text = chiffre4b
                        cseul1.chiffre6.Text = chiffre1h
                        cseul1.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            cseul1.chiffre5.Text = chiffre4b
                            cseul1.chiffre6.Text = chiffre1h
                        Else
                            cseul1.chiffre5.Text = chiffre1h
                            cseul1.chiffre6.Text = chiffre4b
                        End If
                        cseul1.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cseul1.chiffre5.Text = chiffre4b
                            cseul1.chiffre6.Text = chiffre1h

                        Else
                            cseul1.chiffre5.Text = chiffre1h
                            cseul1.chiffre6.Text = chiffre4b

                        End If
                        cseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            cseul1.chiffre5.Text = chiffre4b
                            cseul1.chiffre6.Text = chiffre1h
                        Else
                            cseul1.chiffre5.Text = chiffre1h
                            cseul1.chiffre6.Text = chiffre4b
                        End If
                        cseul1.signe3.Text = ":"
                    End If
                End If

                ' As in path 1, absent neighbours blank their row with "/" and disable its result
                ' field.
                If trd2 = 0 Then
                    cseul1.chiffre3.Text = "/"
                    cseul1.chiffre4.Text = "/"
                    cseul1.resultat2.Text = "/"
                    cseul1.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    cseul1.chiffre5.Text = "/"
                    cseul1.chiffre6.Text = "/"
                    cseul1.resultat3.Text = "/"
                    cseul1.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    cseul1.total.Text = "/"
                    cseul1.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    cseul1.m1.Text = nombrechiffre & " x"
                    cseul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        cseul1.m3.Text = nombrechiffre & " x"
                        cseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        cseul1.m5.Text = nombrechiffre & " x"
                        cseul1.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If
        ' Path 3 runs only when neither side anchor was found. The placed piece must be above, so
        ' the target spot is 53 pixels below it at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 200, Left 100 and a drop at Top 258, Left
                                ' 95 give 258 - 200 - 53 = 5 and -5, so the piece snaps to Top
                                ' 253, Left 100.
                                If triangle61_4.Top - ctrl.Top - 53 <= 10 And triangle61_4.Top - ctrl.Top - 53 >= -10 And (triangle61_4.Left - ctrl.Left <= 10 And triangle61_4.Left - ctrl.Left >= -10) Then
                                    ' Only couleur 2 or 4 on the placed piece's b side accepts a
                                    ' piece below it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle61_4.Top = ctrl.Top + 53
                                        triangle61_4.Left = ctrl.Left
                                        triangle61_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_4.Top = triangle61_1.Top
                                        triangle61_4.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour at the snapped position: d key, couleur 3 or 4, stored in chiffre3d
            ' as in path 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_4.Left - 30 = ctrl2.Left And triangle61_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Here the right neighbour goes into row 3 (trh3, chiffre4g), because row 1 already
            ' holds the above anchor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This right-neighbour test mirrors path 1's: 30 pixels to the
                                    ' right on the same Top, g key, and any couleur from 1 to 4.
                                    If triangle61_4.Left + 30 = ctrl3.Left And triangle61_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_4.Top = triangle61_1.Top
                                            triangle61_4.Left = triangle61_1.Left
                                            triangle61_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap rejection at the path 3 position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_4.Top = ctrl4.Top And triangle61_4.Left = ctrl4.Left And ctrl4.Name <> "triangle61_4" Then
                                    triangle61_4.Enabled = True
                                    triangle61_4.Top = triangle61_1.Top
                                    triangle61_4.Left = triangle61_1.Left
                                    triangle61_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In path 3's form, row 1 pairs the above anchor's b value with the piece's h value.
            ' Row 2 pairs the left neighbour's d value with the piece's g value, and row 3 pairs
            ' the right neighbour's g value with the piece's d value.
            If trg3 = 1 Then
                Dim cseul2 As New calculseul
                cseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    cseul2.chiffre1.Text = chiffre2b
                    cseul2.chiffre2.Text = chiffre1h
                    cseul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        cseul2.chiffre1.Text = chiffre2b
                        cseul2.chiffre2.Text = chiffre1h
                    Else
                        cseul2.chiffre1.Text = chiffre1h
                        cseul2.chiffre2.Text = chiffre2b
                    End If
                    cseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same one-or-two draw as in the other paths.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        cseul2.chiffre1.Text = chiffre2b
                        cseul2.chiffre2.Text = chiffre1h
                    Else
                        cseul2.chiffre1.Text = chiffre1h
                        cseul2.chiffre2.Text = chiffre2b
                    End If
                    cseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        cseul2.chiffre1.Text = chiffre2b
                        cseul2.chiffre2.Text = chiffre1h
                    Else
                        cseul2.chiffre1.Text = chiffre1h
                        cseul2.chiffre2.Text = chiffre2b
                    End If
                    cseul2.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        cseul2.chiffre3.Text = chiffre3d
                        cseul2.chiffre4.Text = chiffre1g
                        cseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            cseul2.chiffre3.Text = chiffre3d
                            cseul2.chiffre4.Text = chiffre1g
                        Else
                            cseul2.chiffre3.Text = chiffre1g
                            cseul2.chiffre4.Text = chiffre3d
                        End If
                        cseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cseul2.chiffre3.Text = chiffre3d
                            cseul2.chiffre4.Text = chiffre1g

                        Else
                            cseul2.chiffre3.Text = chiffre1g
                            cseul2.chiffre4.Text = chiffre3d

                        End If
                        cseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            cseul2.chiffre3.Text = chiffre3d
                            cseul2.chiffre4.Text = chiffre1g
                        Else
                            cseul2.chiffre3.Text = chiffre1g
                            cseul2.chiffre4.Text = chiffre3d
                        End If
                        cseul2.signe2.Text = ":"
                    End If

                End If

                ' Row 3 is filled from the right neighbour, not from a piece above, as in the
                ' other two paths.
                If trh3 = 1 Then
                    If operation = 1 Then
                        cseul2.chiffre5.Text = chiffre4g
                        cseul2.chiffre6.Text = chiffre1d
                        cseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            cseul2.chiffre5.Text = chiffre4g
                            cseul2.chiffre6.Text = chiffre1d
                        Else
                            cseul2.chiffre5.Text = chiffre1d
                            cseul2.chiffre6.Text = chiffre4g
                        End If
                        cseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            cseul2.chiffre5.Text = chiffre4g
                            cseul2.chiffre6.Text = chiffre1d

                        Else
                            cseul2.chiffre5.Text = chiffre1d
                            cseul2.chiffre6.Text = chiffre4g

                        End If
                        cseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            cseul2.chiffre5.Text = chiffre4g
                            cseul2.chiffre6.Text = chiffre1d
                        Else
                            cseul2.chiffre5.Text = chiffre1d
                            cseul2.chiffre6.Text = chiffre4g
                        End If
                        cseul2.signe3.Text = ":"

                    End If

                End If

                ' Absent neighbours blank their rows and disable their result fields, as in the
                ' other paths.
                If trd3 = 0 Then
                    cseul2.chiffre3.Text = "/"
                    cseul2.chiffre4.Text = "/"
                    cseul2.resultat2.Text = "/"
                    cseul2.resultat2.Enabled = False
                End If

                If trh3 = 0 Then

                    cseul2.chiffre5.Text = "/"
                    cseul2.chiffre6.Text = "/"
                    cseul2.resultat3.Text = "/"
                    cseul2.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    cseul2.total.Text = "/"
                    cseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    cseul2.m1.Text = nombrechiffre & " x"
                    cseul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        cseul2.m3.Text = nombrechiffre & " x"
                        cseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        cseul2.m5.Text = nombrechiffre & " x"
                        cseul2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If

        End If



        ' No anchor was found on any path, so the piece was never snapped or disabled and just
        ' goes back to triangle61_1's spot. Drops rejected earlier have already returned through
        ' Exit Sub and never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_4.Top = triangle61_1.Top
            triangle61_4.Left = triangle61_1.Left
        End If

        ' At most one anchor flag can be 1, because each later path runs only when the earlier
        ' ones failed. An accepted drop therefore adds exactly one to compteurtriangle and shows
        ' it in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub


End Class
