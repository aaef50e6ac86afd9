' Handles the release of a draggable triangle piece. A right release swaps it for the alternate
' control triangle10_2, and any other release tries to attach it to a triangle already placed in
' Panel1. It tries three anchor positions in turn: to the right of a placed triangle, to its left,
' then above it. Each anchor snaps within 10 pixels and is accepted only if the couleur value for
' the touching edge, read after calling couleur_triangle, is allowed. A mismatch, an occupied spot
' or no anchor sends the piece back to triangle10_2's position. Once the piece is attached, the
' code checks for neighbours on its other sides, reads each touching edge's number through
' chiffrage, and opens a calculseul window with one arithmetic line per touching edge. The helpers
' share form fields: couleur1 or chiffre must be set before each call, and couleur or
' chiffred/chiffreg/chiffreh are read right after it.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle10_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_1.MouseUpEvent
        ' In a single-line If, all the colon-joined statements are conditional, so only the right
        ' button swaps to triangle10_2. The rest of the handler does not run after a right release.
        If e.button = 2 Then triangle10_1.Visible = False : triangle10_2.Visible = True : triangle10_2.BringToFront() : Exit Sub
        ' Only the left button clears _mouseDown. Any other non-right button, such as the middle
        ' one, still runs the placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False

        ' trg1, trg2 and trg3 record which anchor case attached the piece. The trd and trh flags
        ' record extra touching neighbours in that case. All must start at 0 because every later
        ' block and every calculation line is gated on them.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the piece's own edge numbers for its left, right and bottom sides. Each is
        ' paired with the number on a neighbour's facing edge when the calculation lines are
        ' built; for example, chiffre1g meets chiffre2d when the piece sits to the right of a
        ' placed triangle.
        chiffre1g = 3 : chiffre1d = 7 : chiffre1b = 2

        'ALVATRA droite.
        For a = 1 To 61
            ' Anchor scans cover only the even indices 2, 4 and 6. Odd-indexed triangles,
            ' triangle10_1 among them, are looked at only by the occupancy check further down.
            For b = 2 To 6 Step 2

                ' This builds 61 × 3 names, and each one is compared against every control in
                ' Panel1. A name with no matching control is simply skipped, and controls outside
                ' Panel1 are never seen.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed piece is marked by Enabled = False; this method disables
                        ' triangle10_1 itself when it attaches, so only placed triangles can act
                        ' as anchors. The Top test also excludes any triangle whose Top is not
                        ' above socle1.Top minus one triangle1_1 height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix and
                            ' keeps the index part, so "triangle12_4" gives couleur1 =
                            ' "coul12_4d". The last letter picks the edge. couleur is tested right
                            ' after the call, so couleur1 must be assigned before it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" : Call couleur_triangle()
                            ' This is the snap test, with a 10-pixel tolerance around the slot 30
                            ' pixels right of the anchor at the same Top. Example: anchor at Left
                            ' 200, Top 100 and a release at Left 236, Top 95 give gaps of 6 and
                            ' −5, so the piece snaps to Left 230, Top 100. A release at Left 245
                            ' gives a gap of 15, and no snap happens.
                            If triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10 And triangle10_1.Left - (ctrl.Left + 30) <= 10 And triangle10_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The accepted couleur values depend on the edge letter throughout
                                ' this method: "d" takes 2 or 4, "g" takes 3 or 4, and "h" takes 1
                                ' or 4.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The chiffrage result is read from the field that matches the
                                    ' suffix letter: "d" gives chiffred, "g" gives chiffreg and
                                    ' "h" gives chiffreh. chiffre must be set before the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" : Call chiffrage() : chiffre2d = chiffred
                                    triangle10_1.Top = ctrl.Top
                                    triangle10_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so scans for other
                                    ' pieces will treat it as an anchor. The re-enable steps on
                                    ' the later rejection paths undo this.
                                    triangle10_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece returns to triangle10_2's
                                    ' position and the handler ends. No window opens, and the left
                                    ' and above anchor cases are never tried.
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Neighbour checks use exact equality instead of a tolerance, because the piece has
        ' already snapped to the anchor's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" : Call couleur_triangle()
                                ' Example: with the piece snapped at Left 230, Top 100, a placed
                                ' triangle at Left 260, Top 100 touches its right side. That
                                ' triangle's left edge ("g") is tested.
                                If triangle10_1.Left + 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' A rejected neighbour re-enables the piece and sends it
                                        ' back, which undoes an attachment that had already been
                                        ' accepted.
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" : Call chiffrage() : chiffre3g = chiffreg
                                        trd1 = 1

                                    Else : triangle10_1.Top = triangle10_2.Top : triangle10_1.Left = triangle10_2.Left : triangle10_1.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third check looks for a placed triangle exactly 53 pixels lower at the same Left and
        ' tests its "h" edge against the piece's bottom.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : Call couleur_triangle()
                                ' Example: a piece at Top 100 and Left 230 needs a placed triangle
                                ' at Top 153, Left 230.
                                If triangle10_1.Top + 53 = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : Call chiffrage() : chiffre4h = chiffreh
                                        trh1 = 1
                                    Else : triangle10_1.Top = triangle10_2.Top : triangle10_1.Left = triangle10_2.Left : triangle10_1.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This occupancy check covers the odd indices 1, 3 and 5. If a placed triangle other than
        ' the piece already sits at exactly its position, the piece is re-enabled and sent back
        ' before any window opens. It runs even when trg1 is 0, and an exit here also skips the
        ' left and above anchor cases.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since
                            ' "triangle10_1" is one of the scanned names.
                            If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                triangle10_1.Enabled = True
                                triangle10_1.Top = triangle10_2.Top
                                triangle10_1.Left = triangle10_2.Left
                                triangle10_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'lance calculs
        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each accepted placement, and its
            ' fields are filled only after Show.
            Dim c1 As New calculseul
            c1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the operator for every line: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division. Any other value leaves the operands and signs unset
            ' here.
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d : c1.chiffre2.Text = chiffre1g : c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger number under the > comparison goes first; for
                ' example, chiffre2d 2 and chiffre1g 3 give "3 - 2". Equal values fall to the Else
                ' branch, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then : c1.chiffre1.Text = chiffre2d : c1.chiffre2.Text = chiffre1g
                Else : c1.chiffre1.Text = chiffre1g : c1.chiffre2.Text = chiffre2d : End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2 about equally often. The result only decides the order of the two factors.
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize() : mul = Int(2 * Rnd() + 1)
                If mul = 1 Then : c1.chiffre1.Text = chiffre2d : c1.chiffre2.Text = chiffre1g
                Else : c1.chiffre1.Text = chiffre1g : c1.chiffre2.Text = chiffre2d : End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, following the same comparison rule
                ' as subtraction.
                If chiffre2d > chiffre1g Then : c1.chiffre1.Text = chiffre2d : c1.chiffre2.Text = chiffre1g
                Else : c1.chiffre1.Text = chiffre1g : c1.chiffre2.Text = chiffre2d : End If
                c1.signe1.Text = ":"
            End If

            ' The second line pairs the right neighbour's left-edge number chiffre3g with the
            ' piece's right-edge number chiffre1d, using the same operand-order rules as the first
            ' line.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g : c1.chiffre4.Text = chiffre1d : c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then : c1.chiffre3.Text = chiffre3g : c1.chiffre4.Text = chiffre1d
                    Else : c1.chiffre3.Text = chiffre1d : c1.chiffre4.Text = chiffre3g : End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then : c1.chiffre3.Text = chiffre3g : c1.chiffre4.Text = chiffre1d
                    Else : c1.chiffre3.Text = chiffre1d : c1.chiffre4.Text = chiffre3g : End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then : c1.chiffre3.Text = chiffre3g : c1.chiffre4.Text = chiffre1d
                    Else : c1.chiffre3.Text = chiffre1d : c1.chiffre4.Text = chiffre3g : End If
                    c1.signe2.Text = ":"
                End If
            End If

            ' The third line pairs the lower neighbour's number chiffre4h with the piece's
            ' bottom-edge number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b : c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                    Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                    Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                    Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                    c1.signe3.Text = ":"
                End If
            End If
            ' When a neighbour is missing, its line shows "/" placeholders and its result box is
            ' disabled.
            If trd1 = 0 Then : c1.chiffre3.Text = "/" : c1.chiffre4.Text = "/" : c1.resultat2.Text = "/" : c1.resultat2.Enabled = False : End If
            If trh1 = 0 Then : c1.chiffre5.Text = "/" : c1.chiffre6.Text = "/" : c1.resultat3.Text = "/" : c1.resultat3.Enabled = False : End If
            ' When neither extra neighbour is present, only the first line is used, so the total
            ' box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then : c1.total.Text = "/" : c1.total.Enabled = False : End If
            ' When chiffremultiple is 1, each operand label in a used line is prefixed with
            ' nombrechiffre and " x"; for example, nombrechiffre 3 makes m1 show "3 x".
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x" : c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then : c1.m3.Text = nombrechiffre & " x" : c1.m4.Text = nombrechiffre & " x" : End If
                If trh1 = 1 Then : c1.m5.Text = nombrechiffre & " x" : c1.m6.Text = nombrechiffre & " x" : End If
            End If
        End If

        ' The second anchor case runs only when no right-side attachment happened. It places the
        ' piece 30 pixels left of a placed triangle, whose left edge ("g") must carry 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" : Call couleur_triangle()

                                ' Example: for an anchor at Left 200, Top 100 the target slot is
                                ' Left 170. A release at Left 163, Top 108 gives gaps of −7 and 8,
                                ' so the piece snaps to Left 170, Top 100.
                                If triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10 And triangle10_1.Left - (ctrl.Left - 30) <= 10 And triangle10_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" : Call chiffrage() : chiffre2g = chiffreg
                                        triangle10_1.Top = ctrl.Top
                                        triangle10_1.Left = ctrl.Left - 30
                                        triangle10_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this case and is not read
                                        ' anywhere in this method.
                                        gauche = 1
                                    Else
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this case the side neighbour is on the piece's left, exactly 30 pixels lower in
            ' Left, and its right edge ("d") is read into chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : Call couleur_triangle()
                                    If triangle10_1.Left - 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : Call chiffrage() : chiffre3d = chiffred
                                            trd2 = 1

                                        Else : triangle10_1.Top = triangle10_2.Top : triangle10_1.Left = triangle10_2.Left : triangle10_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The lower neighbour check works as in the first case: exactly 53 pixels below at the
            ' same Left, with the result stored in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" : Call couleur_triangle()
                                    If triangle10_1.Top + 53 = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h" : Call chiffrage() : chiffre4h = chiffreh
                                            trh2 = 1
                                        Else : triangle10_1.Top = triangle10_2.Top : triangle10_1.Left = triangle10_2.Left : triangle10_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy check as in the first case. An exit here also skips the
            ' above-anchor case.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'lance calculsBGD
            If trg2 = 1 Then

                ' The lines mirror the first case with the sides swapped. The anchor's left-edge
                ' number chiffre2g meets the piece's right-edge number chiffre1d, and the left
                ' neighbour's chiffre3d meets chiffre1g.
                Dim c1 As New calculseul
                c1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    c1.chiffre1.Text = chiffre2g : c1.chiffre2.Text = chiffre1d : c1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then : c1.chiffre1.Text = chiffre2g : c1.chiffre2.Text = chiffre1d
                    Else : c1.chiffre1.Text = chiffre1d : c1.chiffre2.Text = chiffre2g : End If
                    c1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then : c1.chiffre1.Text = chiffre2g : c1.chiffre2.Text = chiffre1d
                    Else : c1.chiffre1.Text = chiffre1d : c1.chiffre2.Text = chiffre2g : End If
                    c1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then : c1.chiffre1.Text = chiffre2g : c1.chiffre2.Text = chiffre1d
                    Else : c1.chiffre1.Text = chiffre1d : c1.chiffre2.Text = chiffre2g : End If
                    c1.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g : c1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then : c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g
                        Else : c1.chiffre3.Text = chiffre1g : c1.chiffre4.Text = chiffre3d : End If
                        c1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then : c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g
                        Else : c1.chiffre3.Text = chiffre1g : c1.chiffre4.Text = chiffre3d : End If
                        c1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then : c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g
                        Else : c1.chiffre3.Text = chiffre1g : c1.chiffre4.Text = chiffre3d : End If
                        c1.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b : c1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                        Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                        c1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                        Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                        c1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                        Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                        c1.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then : c1.chiffre3.Text = "/" : c1.chiffre4.Text = "/" : c1.resultat2.Text = "/" : c1.resultat2.Enabled = False : End If
                If trh2 = 0 Then : c1.chiffre5.Text = "/" : c1.chiffre6.Text = "/" : c1.resultat3.Text = "/" : c1.resultat3.Enabled = False : End If
                If trd2 = 0 And trh2 = 0 Then : c1.total.Text = "/" : c1.total.Enabled = False : End If
                If chiffremultiple = 1 Then
                    c1.m1.Text = nombrechiffre & " x" : c1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then : c1.m3.Text = nombrechiffre & " x" : c1.m4.Text = nombrechiffre & " x" : End If
                    If trh2 = 1 Then : c1.m5.Text = nombrechiffre & " x" : c1.m6.Text = nombrechiffre & " x" : End If
                End If

            End If
        End If

        ' The third anchor case runs only when neither side attachment happened. It places the
        ' piece above a placed triangle, 53 pixels higher at the same Left, and tests the anchor's
        ' "h" edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" : Call couleur_triangle()
                                ' Top − ctrl.Top + 53 is the vertical gap to the slot at ctrl.Top
                                ' − 53. Example: for an anchor at Top 200, a release at Top 150
                                ' gives 150 − 200 + 53 = 3, which is within ±10, so the piece
                                ' snaps to Top 147.
                                If triangle10_1.Top - ctrl.Top + 53 <= 10 And triangle10_1.Top - ctrl.Top + 53 >= -10 And triangle10_1.Left - ctrl.Left <= 10 And triangle10_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" : Call chiffrage() : chiffre2h = chiffreh
                                        triangle10_1.Top = ctrl.Top - 53
                                        triangle10_1.Left = ctrl.Left
                                        triangle10_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Both side neighbours are checked here. The left one (Left − 30, "d" edge) goes into
            ' chiffre3d and the right one (Left + 30, "g" edge) goes into chiffre3g, and either of
            ' them sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" : Call couleur_triangle()
                                    If triangle10_1.Left - 30 = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" : Call chiffrage() : chiffre3d = chiffred
                                            trd3 = 1

                                        Else : triangle10_1.Top = triangle10_2.Top : triangle10_1.Left = triangle10_2.Left : triangle10_1.Enabled = True : Exit Sub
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

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" : Call couleur_triangle()
                                    If triangle10_1.Left + 30 = ctrl3.Left And triangle10_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" : Call chiffrage() : chiffre3g = chiffreg
                                            trd3 = 1

                                        Else : triangle10_1.Top = triangle10_2.Top : triangle10_1.Left = triangle10_2.Left : triangle10_1.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupancy check again, run after the above-anchor snap and before
            ' the window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The first line pairs the anchor's number chiffre2h with the piece's bottom-edge
            ' number chiffre1b. The second line is built from chiffre3d and chiffre1g whenever
            ' trd3 is set.
            If trg3 = 1 Then

                Dim c1 As New calculseul
                c1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    c1.chiffre1.Text = chiffre2h : c1.chiffre2.Text = chiffre1b : c1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then : c1.chiffre1.Text = chiffre2h : c1.chiffre2.Text = chiffre1b
                    Else : c1.chiffre1.Text = chiffre1b : c1.chiffre2.Text = chiffre2h : End If
                    c1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then : c1.chiffre1.Text = chiffre2h : c1.chiffre2.Text = chiffre1b
                    Else : c1.chiffre1.Text = chiffre1b : c1.chiffre2.Text = chiffre2h : End If
                    c1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then : c1.chiffre1.Text = chiffre2h : c1.chiffre2.Text = chiffre1b
                    Else : c1.chiffre1.Text = chiffre1b : c1.chiffre2.Text = chiffre2h : End If
                    c1.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g : c1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then : c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g
                        Else : c1.chiffre3.Text = chiffre1g : c1.chiffre4.Text = chiffre3d : End If
                        c1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then : c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g
                        Else : c1.chiffre3.Text = chiffre1g : c1.chiffre4.Text = chiffre3d : End If
                        c1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then : c1.chiffre3.Text = chiffre3d : c1.chiffre4.Text = chiffre1g
                        Else : c1.chiffre3.Text = chiffre1g : c1.chiffre4.Text = chiffre3d : End If
                        c1.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b : c1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                        Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                        c1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                        Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                        c1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then : c1.chiffre5.Text = chiffre4h : c1.chiffre6.Text = chiffre1b
                        Else : c1.chiffre5.Text = chiffre1b : c1.chiffre6.Text = chiffre4h : End If
                        c1.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then : c1.chiffre3.Text = "/" : c1.chiffre4.Text = "/" : c1.resultat2.Text = "/" : c1.resultat2.Enabled = False : End If
                If trh3 = 0 Then : c1.chiffre5.Text = "/" : c1.chiffre6.Text = "/" : c1.resultat3.Text = "/" : c1.resultat3.Enabled = False : End If
                If trd3 = 0 And trh3 = 0 Then : c1.total.Text = "/" : c1.total.Enabled = False : End If
                If chiffremultiple = 1 Then
                    c1.m1.Text = nombrechiffre & " x" : c1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then : c1.m3.Text = nombrechiffre & " x" : c1.m4.Text = nombrechiffre & " x" : End If
                    If trh3 = 1 Then : c1.m5.Text = nombrechiffre & " x" : c1.m6.Text = nombrechiffre & " x" : End If
                End If

            End If
        End If

        ' Any accepted attachment increments compteurtriangle and shows the new count in compteur.
        ' Paths that exited early never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle += 1 : compteur.Text = compteurtriangle

        ' When no anchor was within range in any case, the piece goes back to triangle10_2's
        ' position. It was never disabled on this path, so it stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle10_1.Top = triangle10_2.Top
            triangle10_1.Left = triangle10_2.Left
        End If

    End Sub
End Class
