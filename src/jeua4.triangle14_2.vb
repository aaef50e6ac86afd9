' Handles the mouse release of the draggable piece triangle14_2 on Panel1. A left release tries to
' snap it to a disabled, odd-suffixed triangle: first 30 px to that piece's right, then 30 px to
' its left, then 53 px below it, each pass tried only when the earlier ones found no anchor. After
' a snap it looks for placed pieces touching its other edges, each of which must carry an accepted
' couleur value, and sends the piece back to triangle14_1's position on a mismatch or when a
' disabled even-suffixed piece already sits on the spot. The numbers gathered by chiffrage become
' up to three exercises on a new calculseul form, chosen by operation, and compteurtriangle goes
' up by one. couleur_triangle and chiffrage take no arguments, so each call is preceded by setting
' couleur1 or chiffre and followed by reading couleur or chiffred, chiffreg or chiffreb.
Imports System.Math
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle14_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_2.MouseUpEvent
        ' A right-click swaps in triangle14_3 as the flipped piece. The placement checks below do
        ' not run.
        If e.button = 2 Then
            triangle14_2.Visible = False
            triangle14_3.Visible = True
            ' BringToFront raises triangle14_3 above overlapping controls in Panel1, so it is
            ' drawn on top and gets the next clicks where the two pieces overlap.
            triangle14_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button value other than 2, such as a middle click,
        ' still runs all the placement checks below, just without resetting _mouseDown.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on every release. trg1 to trg3 record which of the three
        ' anchoring passes snapped the piece, and trd1 to trd3 and trh1 to trh3 record the extra
        ' neighbours found in that pass. The popup, placeholder and counter logic at the end reads
        ' only these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three edge numbers, fixed for triangle14_2. Each exercise
        ' pairs one of them with the number read from the touching edge of a neighbour. For
        ' example, a neighbour's d edge against this piece's g edge gives chiffre2d paired with 9.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 6
        ' First pass: the piece is tested as sitting 30 px to the right of a placed piece. 183
        ' names, triangle1_1 to triangle61_5 with second index 1, 3 or 5, are built, and each one
        ' is looked up by walking every control in Panel1. triangle14_2, with index 2, can never
        ' be its own anchor.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, because a snapped piece is
                        ' disabled. The Top test also requires the release to be higher than
                        ' socle1.Top minus one triangle height, so a drop near socle1 never snaps
                        ' in this pass. The later neighbour checks do not repeat this height test.
                        If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix, so for triangle3_1
                            ' couleur1 becomes "coul3_1d". The length 12 only needs to cover the
                            ' rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so the call is relied on to
                            ' set couleur for the edge named in couleur1.
                            Call couleur_triangle()
                            ' The window is ±10 px on both axes around (ctrl.Left + 30, ctrl.Top).
                            ' Example: with an anchor at Left 200, Top 100, a release at Left 236,
                            ' Top 95 gives differences 6 and -5. Both are inside the window, so
                            ' the piece snaps to Left 230, Top 100.
                            If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left + 30) <= 10 And triangle14_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 on the anchor's d edge is accepted here. Any
                                ' other value returns the piece to triangle14_1 and ends the
                                ' handler before any popup or counter change.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is relied on to leave the number for the edge
                                    ' named in chiffre in chiffred. That number is copied into
                                    ' chiffre2d for the first exercise row.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle14_2.Top = ctrl.Top
                                    triangle14_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same Enabled =
                                    ' False test this handler uses to find anchors. The scan keeps
                                    ' running after the snap, so the remaining names are still
                                    ' examined against the new position.
                                    triangle14_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece has not been disabled on this path, so only its
                                    ' position needs restoring.
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour in the first pass. Because the position is now snapped, an exact match
        ' is required: a placed piece whose Left is exactly this Left + 30 on the same Top,
        ' touching the piece's other side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is checked here, and only couleur 3 or 4
                                ' is accepted. Its number ends up in chiffre3g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle14_2.Left + 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after the snap must also re-enable the
                                        ' piece, because the snap disabled it. trg1 stays set, but
                                        ' the exit skips the popup and the counter.
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour: a placed piece exactly 53 px higher at the same Left, read through its
        ' b edge and accepted for couleur 1 or 4. Its number goes to chiffre4b, which the second
        ' pass also uses for its third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Exact equality works here because Top was snapped to an anchor's
                                ' Top in the loop above.
                                If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run whether or not the first pass snapped. A disabled piece with second
        ' index 2, 4 or 6 at exactly the same Top and Left sends the piece back and re-enables it.
        ' Because this runs after the neighbour checks, even a full colour match is discarded, and
        ' because it runs before the popup, no form is shown.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself, whose index 2 falls inside
                            ' the even range scanned here. Without it, a snapped (and so disabled)
                            ' triangle14_2 would always match its own position.
                            If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_2" Then
                                triangle14_2.Enabled = True
                                triangle14_2.Top = triangle14_1.Top
                                triangle14_2.Left = triangle14_1.Left
                                triangle14_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Popup for the first pass: one new calculseul form per successful snap, shown before its
        ' fields are filled. Row one always pairs chiffre2d with chiffre1g. Only operation values
        ' 1 to 4 write the chiffre and signe texts; any other value leaves them untouched.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. On a tie the Else branch runs and the order makes no difference.
                ' Example: chiffre2d 4 and chiffre1g 9 fail the test and display as 9 - 4.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds.
                ' For example, Rnd 0.7 gives 2.4, truncated to 2, which puts the piece's own
                ' number first. Randomize reseeds from the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. Example: 3 and 6 are
                ' shown as 6 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row two appears only when the second neighbour was found. It pairs chiffre3g with
            ' chiffre1d under the same per-operation ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so in a multiplication exercise the
                    ' three rows can come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs chiffre4b from the piece above with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' Missing rows are filled with "/" and their answer boxes are disabled so they cannot
            ' be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, leaving a single exercise
            ' on the form.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a prefix label of nombrechiffre
            ' followed by " x". m1 and m2 are always set because row one always exists in this
            ' branch; m3 to m6 are set only for filled rows.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second pass, tried only when the first found no anchor. The piece is tested as sitting
        ' 30 px to the left of a placed piece, using that piece's g edge with couleur 3 or 4 and
        ' storing its number in chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same ±10 px window, now centred on (ctrl.Left - 30, ctrl.Top).
                                ' Example: an anchor at Left 200 gives a target of 170; a release
                                ' at 162 gives -8, inside the window, and snaps to 170.
                                If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left - 30) <= 10 And triangle14_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_2.Top = ctrl.Top
                                        triangle14_2.Left = ctrl.Left - 30
                                        triangle14_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        ' A position-only restore, since the piece has not been
                                        ' disabled yet in this pass.
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour on the far side: a placed piece exactly 30 px further left, read through
            ' its d edge with couleur 2 or 4. Its number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Piece above: exactly 53 px higher at the same Left, read through its b edge with
            ' couleur 1 or 4, into the shared chiffre4b as in the first pass.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as in the first pass. It runs even when this pass found no
            ' anchor; with no snap it only triggers on an exact coordinate match.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second-pass exercises pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h. They use the same ordering and random-swap rules as the
            ' first pass.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabling follow the first-pass rules, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Prefix labels follow the first-pass rule; m1 and m2 always apply because trg2 is
                ' 1 here.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third pass, tried only when neither side pass snapped. The piece is tested as sitting 53
        ' px below a placed piece, using that piece's b edge with couleur 1 or 4 and storing its
        ' number in chiffre2b, which pairs with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' 53 is subtracted before the ±10 px test, so the window is
                                ' centred on ctrl.Top + 53 and on the same Left. Example: an
                                ' anchor at Top 100 gives a target of 153; a release at Top 160
                                ' gives 7 and snaps to 153.
                                If triangle14_2.Top - ctrl.Top - 53 <= 10 And triangle14_2.Top - ctrl.Top - 53 >= -10 And triangle14_2.Left - ctrl.Left <= 10 And triangle14_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is snapped exactly under the anchor, so the
                                        ' exact-match neighbour tests below can compare Left and
                                        ' Top directly.
                                        triangle14_2.Top = ctrl.Top + 53
                                        triangle14_2.Left = ctrl.Left
                                        triangle14_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this pass the side neighbours are sought on both sides. The first is a piece
            ' exactly 30 px to the left, read through its d edge with couleur 2 or 4, giving
            ' chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The second is a piece exactly 30 px to the right, read through its g edge with
            ' couleur 3 or 4. Its number fills chiffre4g, not chiffre4b, so this pass's third row
            ' reads chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle14_2.Left + 30 = ctrl3.Left And triangle14_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check identical to the other passes: a disabled even-suffixed piece at the
            ' exact spot rejects the drop before the form opens.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Third-pass exercises pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and
            ' chiffre4g with chiffre1d, using the same ordering and random-swap rules.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Placeholders follow the same rules, driven here by trd3 and trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Prefix labels follow the same rule; m1 and m2 always apply because trg3 is 1
                ' here.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No pass found an anchor, so the piece returns to triangle14_1's position. It was never
        ' disabled on this path, so Enabled is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_2.Top = triangle14_1.Top
            triangle14_2.Left = triangle14_1.Left
        End If
        ' Every rejection path exits earlier, so only a snap that survived all the neighbour and
        ' overlap checks adds one to compteurtriangle. The new count is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
