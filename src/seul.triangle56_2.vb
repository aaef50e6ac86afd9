' Handles the mouse release that ends a drag of triangle56_2 on Panel1. It tries to snap the piece
' next to a piece already placed on the board, checks the colour code of each edge it touches, and
' on success opens a calculseul form with one exercise per matched edge. Three placement attempts
' run in order: 30 px right of a placed piece, 30 px left of one, then 53 px below one. Each later
' attempt runs only if no earlier one snapped. A placed piece is an odd-suffixed triangleN_1/_3/_5
' control whose Enabled is False, and lookups go through couleur_triangle and chiffrage, with the
' name passed in couleur1 or chiffre and the result read back from couleur, chiffred, chiffreg or
' chiffreb. A rejected edge, an exact overlap with a disabled even-suffixed piece, or no match at
' all sends the piece back to triangle56_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle56_2. Only button values 2 and 1 are tested, so
    ''' any other button value skips both the swap and the _mouseDown reset but still goes through
    ''' all the placement checks below.
    ''' </summary>
    Private Sub triangle56_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_2.MouseUpEvent
        If e.button = 2 Then
            triangle56_2.Visible = False
            triangle56_3.Visible = True
            triangle56_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button ends the drag. A right-click swaps triangle56_2 for triangle56_3
        ' and does not fall through to the placement checks below.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags start at 0 on every non-right-click release so that no result from an
        ' earlier drop carries into this one. trgN records that attempt N snapped the piece, and
        ' trdN and trhN record that attempt N also matched a second and a third neighbour. The
        ' form rows and the final counter are driven only by these flags.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece, used as its own operand in each exercise. chiffre1g is
        ' paired with a neighbour's d value, chiffre1d with a g value and chiffre1h with a b
        ' value. They are set before any lookup because every form filled below reads them.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 3
        ' First attempt: find a placed piece that triangle56_2 was dropped about 30 px to the
        ' right of. Names triangle1_1 to triangle61_5 with odd suffixes only (61 × 3 = 183 names)
        ' are built one by one and each is compared with every control in Panel1, so only names
        ' that exist on the panel ever match.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Enabled = False marks a piece already fixed on the board, the same mark
                        ' this handler puts on triangle56_2 when it snaps. The height test does
                        ' not depend on ctrl: a drop at or below socle1.Top minus one triangle1_1
                        ' height never snaps in any attempt and ends back at triangle56_1's
                        ' position.
                        If ctrl.enabled = False And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". This test uses the
                            ' trailing letter d, and the other position tests below use g or b on
                            ' the same base name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed odd piece before the distance
                            ' test, but couleur is only read when the test below passes.
                            Call couleur_triangle()
                            ' Snap window of ±10 px on both axes around the spot 30 px right of
                            ' ctrl. With ctrl at Left 100, Top 200, a drop at Left 138, Top 193
                            ' passes (138 − 130 = 8, 193 − 200 = −7), while a drop at Left 141
                            ' fails (11).
                            If triangle56_2.Top - ctrl.top <= 10 And triangle56_2.Top - ctrl.top >= -10 And triangle56_2.Left - (ctrl.Left + 30) <= 10 And triangle56_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 accept a piece here. Any other value
                                ' of couleur sends the piece back and ends the handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffrage receives the same name that was built for
                                    ' couleur_triangle, and its chiffred result is saved in
                                    ' chiffre2d, the first operand of row one on the form.
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the snap spot, which lets
                                    ' the later neighbour and overlap tests use exact equality
                                    ' instead of a tolerance.
                                    triangle56_2.Top = ctrl.Top
                                    triangle56_2.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same placed mark the scans
                                    ' look for. The scan does not stop here, so any further
                                    ' control inside the window runs this block again against the
                                    ' updated position.
                                    triangle56_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected edge: the piece returns to triangle56_1's position
                                    ' and the handler stops, so no flag is set, no form opens and
                                    ' the counter is unchanged. Enabled is left alone here,
                                    ' whereas the later reject branches set it back to True after
                                    ' a snap.
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for the first attempt: a placed piece exactly 30 px further right on
        ' the same row, checked on its g edge. This runs only after a snap, because it relies on
        ' triangle56_2's snapped coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality works because the piece now sits on the snap
                                ' spot. With ctrl at Left 100, Top 200, the piece is at Left 130,
                                ' and this test looks for a placed piece at Left 160, Top 200.
                                If triangle56_2.Left + 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept this edge. The value then goes to
                                    ' chiffre3g and trd1 is set, which together fill row two of
                                    ' the form.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting here undoes the snap: the piece returns to
                                        ' triangle56_1's position and is enabled again, since the
                                        ' first pass disabled it. chiffre2d keeps its value but is
                                        ' never shown, because the handler exits before any form
                                        ' opens.
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for the first attempt: a placed piece exactly 53 px higher at the same
        ' Left, checked on its b edge.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' With triangle56_2 snapped to Top 200, Left 130, this matches a
                                ' placed piece at Top 147, Left 130.
                                If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 accepts this edge, so only a value of
                                    ' couleur outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        triangle56_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        ' Overlap guard: if a disabled even-suffixed piece (triangleN_2, _4 or _6) sits at exactly
        ' triangle56_2's current Top and Left, the drop is undone and the handler stops before any
        ' form opens or the counter changes. The name test stops triangle56_2, which is
        ' even-suffixed and disabled after a snap, from matching itself. When trg1 is 0 it checks
        ' the unmoved drop position.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                triangle56_2.Enabled = True
                                triangle56_2.Top = triangle56_1.Top
                                triangle56_2.Left = triangle56_1.Left
                                triangle56_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A successful first attempt opens a new calculseul instance for this drop, and the blocks
        ' below fill one exercise row per matched edge. Each successful drop creates its own form,
        ' so several can be open at once.
        If trg1 = 1 Then
            Dim nouvellecalcul As calculseul = New calculseul
            nouvellecalcul.Show()
            ' Timer2 and valide are set the same way in all three attempts whenever a form is
            ' opened.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the exercise. 1 shows the neighbour value, then this piece's
            ' value, with "+". 2 and 4 put the larger value first, with "-" and ":". 3 picks the
            ' order at random, with "x". Any other value leaves row one's numbers and sign unset.
            If operation = 1 Then
                nouvellecalcul.chiffre1.Text = chiffre2d
                nouvellecalcul.chiffre2.Text = chiffre1g
                nouvellecalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger value first: chiffre2d 3 and chiffre1g 2 show 3 - 2, while chiffre2d 1
                ' shows 2 - 1. Equal values fall to the Else branch and show this piece's value
                ' first.
                If chiffre2d > chiffre1g Then
                    nouvellecalcul.chiffre1.Text = chiffre2d
                    nouvellecalcul.chiffre2.Text = chiffre1g
                Else
                    nouvellecalcul.chiffre1.Text = chiffre1g
                    nouvellecalcul.chiffre2.Text = chiffre2d
                End If
                nouvellecalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize with no argument reseeds the generator from the system timer before
                ' each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.37 gives 1.74 → 1 (neighbour value first) and Rnd 0.81
                ' gives 2.62 → 2 (own value first).
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nouvellecalcul.chiffre1.Text = chiffre2d
                    nouvellecalcul.chiffre2.Text = chiffre1g
                Else
                    nouvellecalcul.chiffre1.Text = chiffre1g
                    nouvellecalcul.chiffre2.Text = chiffre2d
                End If
                nouvellecalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    nouvellecalcul.chiffre1.Text = chiffre2d
                    nouvellecalcul.chiffre2.Text = chiffre1g
                Else
                    nouvellecalcul.chiffre1.Text = chiffre1g
                    nouvellecalcul.chiffre2.Text = chiffre2d
                End If
                nouvellecalcul.signe1.Text = ":"
            End If
            ' Row two is filled only when the second neighbour matched. It pairs chiffre3g with
            ' this piece's chiffre1d under the same operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouvellecalcul.chiffre3.Text = chiffre3g
                    nouvellecalcul.chiffre4.Text = chiffre1d
                    nouvellecalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouvellecalcul.chiffre3.Text = chiffre3g
                        nouvellecalcul.chiffre4.Text = chiffre1d
                    Else
                        nouvellecalcul.chiffre3.Text = chiffre1d
                        nouvellecalcul.chiffre4.Text = chiffre3g
                    End If
                    nouvellecalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvellecalcul.chiffre3.Text = chiffre3g
                        nouvellecalcul.chiffre4.Text = chiffre1d
                    Else
                        nouvellecalcul.chiffre3.Text = chiffre1d
                        nouvellecalcul.chiffre4.Text = chiffre3g
                    End If
                    nouvellecalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouvellecalcul.chiffre3.Text = chiffre3g
                        nouvellecalcul.chiffre4.Text = chiffre1d
                    Else
                        nouvellecalcul.chiffre3.Text = chiffre1d
                        nouvellecalcul.chiffre4.Text = chiffre3g
                    End If
                    nouvellecalcul.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h, again only when its
            ' flag is set.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouvellecalcul.chiffre5.Text = chiffre4b
                    nouvellecalcul.chiffre6.Text = chiffre1h
                    nouvellecalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nouvellecalcul.chiffre5.Text = chiffre4b
                        nouvellecalcul.chiffre6.Text = chiffre1h
                    Else
                        nouvellecalcul.chiffre5.Text = chiffre1h
                        nouvellecalcul.chiffre6.Text = chiffre4b
                    End If
                    nouvellecalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvellecalcul.chiffre5.Text = chiffre4b
                        nouvellecalcul.chiffre6.Text = chiffre1h
                    Else
                        nouvellecalcul.chiffre5.Text = chiffre1h
                        nouvellecalcul.chiffre6.Text = chiffre4b
                    End If
                    nouvellecalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nouvellecalcul.chiffre5.Text = chiffre4b
                        nouvellecalcul.chiffre6.Text = chiffre1h
                    Else
                        nouvellecalcul.chiffre5.Text = chiffre1h
                        nouvellecalcul.chiffre6.Text = chiffre4b
                    End If
                    nouvellecalcul.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both numbers and in its answer box,
            ' and the box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                nouvellecalcul.chiffre3.Text = "/"
                nouvellecalcul.chiffre4.Text = "/"
                nouvellecalcul.resultat2.Text = "/"
                nouvellecalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouvellecalcul.chiffre5.Text = "/"
                nouvellecalcul.chiffre6.Text = "/"
                nouvellecalcul.resultat3.Text = "/"
                nouvellecalcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, that is, when the
            ' drop matched a single edge.
            If trd1 = 0 And trh1 = 0 Then
                nouvellecalcul.total.Text = "/"
                nouvellecalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' both of its m labels. Rows shown as "/" keep their m labels as the form created
            ' them.
            If chiffremultiple = 1 Then
                nouvellecalcul.m1.Text = nombrechiffre & " x"
                nouvellecalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouvellecalcul.m3.Text = nombrechiffre & " x"
                    nouvellecalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouvellecalcul.m5.Text = nombrechiffre & " x"
                    nouvellecalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, tried only when the first did not snap. The drop must lie within ±10 px
        ' of the spot 30 px left of a placed piece, whose g edge is checked and accepts codes 3 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' With ctrl at Left 100, Top 200, the target is Left 70. A drop at
                                ' Left 64, Top 206 passes (−6 and 6), while Left 58 fails (−12).
                                If triangle56_2.Top - ctrl.Top <= 10 And triangle56_2.Top - ctrl.Top >= -10 And triangle56_2.Left - (ctrl.Left - 30) <= 10 And triangle56_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle56_2.Top = ctrl.Top
                                        triangle56_2.Left = ctrl.Left - 30
                                        triangle56_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-side snap and is never
                                        ' cleared by this handler.
                                        gauche = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour of the left-side snap: a placed piece exactly 30 px further left on
            ' the same row, checked on its d edge with codes 2 or 4. Its value is stored in
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' With ctrl at Left 100, the piece sits at 70, so this looks
                                    ' for a placed piece at Left 40 with the same Top.
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Undoing the left-side snap also re-enables the
                                            ' piece, because this attempt disabled it when it
                                            ' snapped.
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Upper neighbour of the left-side snap, found and accepted as in the first attempt
            ' (53 px above, codes 1 to 4), again stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle56_2.Top - 53 = ctrl3.Top And triangle56_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Same overlap guard as after the first attempt. When trg2 is 0, it rechecks the
            ' unmoved drop position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                    triangle56_2.Enabled = True
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left-side snap. Row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h. Each row is
            ' laid out by operation exactly as in the first form.
            If trg2 = 1 Then
                Dim deuxiemecalcul As calculseul = New calculseul
                deuxiemecalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    deuxiemecalcul.chiffre1.Text = chiffre2g
                    deuxiemecalcul.chiffre2.Text = chiffre1d
                    deuxiemecalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        deuxiemecalcul.chiffre1.Text = chiffre2g
                        deuxiemecalcul.chiffre2.Text = chiffre1d
                    Else
                        deuxiemecalcul.chiffre1.Text = chiffre1d
                        deuxiemecalcul.chiffre2.Text = chiffre2g
                    End If
                    deuxiemecalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        deuxiemecalcul.chiffre1.Text = chiffre2g
                        deuxiemecalcul.chiffre2.Text = chiffre1d
                    Else
                        deuxiemecalcul.chiffre1.Text = chiffre1d
                        deuxiemecalcul.chiffre2.Text = chiffre2g
                    End If
                    deuxiemecalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        deuxiemecalcul.chiffre1.Text = chiffre2g
                        deuxiemecalcul.chiffre2.Text = chiffre1d
                    Else
                        deuxiemecalcul.chiffre1.Text = chiffre1d
                        deuxiemecalcul.chiffre2.Text = chiffre2g
                    End If
                    deuxiemecalcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        deuxiemecalcul.chiffre3.Text = chiffre3d
                        deuxiemecalcul.chiffre4.Text = chiffre1g
                        deuxiemecalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            deuxiemecalcul.chiffre3.Text = chiffre3d
                            deuxiemecalcul.chiffre4.Text = chiffre1g
                        Else
                            deuxiemecalcul.chiffre3.Text = chiffre1g
                            deuxiemecalcul.chiffre4.Text = chiffre3d
                        End If
                        deuxiemecalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            deuxiemecalcul.chiffre3.Text = chiffre3d
                            deuxiemecalcul.chiffre4.Text = chiffre1g
                        Else
                            deuxiemecalcul.chiffre3.Text = chiffre1g
                            deuxiemecalcul.chiffre4.Text = chiffre3d
                        End If
                        deuxiemecalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            deuxiemecalcul.chiffre3.Text = chiffre3d
                            deuxiemecalcul.chiffre4.Text = chiffre1g
                        Else
                            deuxiemecalcul.chiffre3.Text = chiffre1g
                            deuxiemecalcul.chiffre4.Text = chiffre3d
                        End If
                        deuxiemecalcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        deuxiemecalcul.chiffre5.Text = chiffre4b
                        deuxiemecalcul.chiffre6.Text = chiffre1h
                        deuxiemecalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            deuxiemecalcul.chiffre5.Text = chiffre4b
                            deuxiemecalcul.chiffre6.Text = chiffre1h
                        Else
                            deuxiemecalcul.chiffre5.Text = chiffre1h
                            deuxiemecalcul.chiffre6.Text = chiffre4b
                        End If
                        deuxiemecalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            deuxiemecalcul.chiffre5.Text = chiffre4b
                            deuxiemecalcul.chiffre6.Text = chiffre1h
                        Else
                            deuxiemecalcul.chiffre5.Text = chiffre1h
                            deuxiemecalcul.chiffre6.Text = chiffre4b
                        End If
                        deuxiemecalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            deuxiemecalcul.chiffre5.Text = chiffre4b
                            deuxiemecalcul.chiffre6.Text = chiffre1h
                        Else
                            deuxiemecalcul.chiffre5.Text = chiffre1h
                            deuxiemecalcul.chiffre6.Text = chiffre4b
                        End If
                        deuxiemecalcul.signe3.Text = ":"
                    End If
                End If
                ' Empty rows, their answer boxes and the total are shown as "/" and disabled under
                ' the same rules as the first form.
                If trd2 = 0 Then
                    deuxiemecalcul.chiffre3.Text = "/"
                    deuxiemecalcul.chiffre4.Text = "/"
                    deuxiemecalcul.resultat2.Text = "/"
                    deuxiemecalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    deuxiemecalcul.chiffre5.Text = "/"
                    deuxiemecalcul.chiffre6.Text = "/"
                    deuxiemecalcul.resultat3.Text = "/"
                    deuxiemecalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    deuxiemecalcul.total.Text = "/"
                    deuxiemecalcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    deuxiemecalcul.m1.Text = nombrechiffre & " x"
                    deuxiemecalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        deuxiemecalcul.m3.Text = nombrechiffre & " x"
                        deuxiemecalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        deuxiemecalcul.m5.Text = nombrechiffre & " x"
                        deuxiemecalcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Third attempt, only when neither side snap happened. The drop must lie within ±10 px of
        ' the spot 53 px below a placed piece at the same Left, whose b edge accepts any code from
        ' 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle56_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: with ctrl at Top 147, Left 130, the target Top is 200.
                                ' A drop at Top 208, Left 124 passes (208 − 147 − 53 = 8 and −6).
                                If triangle56_2.Top - ctrl.top - 53 <= 10 And triangle56_2.Top - ctrl.top - 53 >= -10 And triangle56_2.Left - ctrl.Left <= 10 And triangle56_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping puts triangle56_2 exactly 53 px under ctrl.
                                        ' This is the reverse of the 53 px upward lookup the other
                                        ' two attempts use for their third neighbour.
                                        triangle56_2.Top = ctrl.Top + 53
                                        triangle56_2.Left = ctrl.Left
                                        triangle56_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_2.Top = triangle56_1.Top
                                        triangle56_2.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour of the lowered piece: a placed piece exactly 30 px to the left
            ' on the same Top, checked on its d edge with codes 2 or 4. Its value goes to
            ' chiffre3d, and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' With triangle56_2 at Left 130, Top 200, this matches a
                                    ' placed piece at Left 100, Top 200.
                                    If triangle56_2.Left - 30 = ctrl2.Left And triangle56_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour: a placed piece exactly 30 px to the right, checked on its g
            ' edge with codes 3 or 4. In this attempt, trh3 records this side match, and the value
            ' goes to chiffre4g rather than chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    ' With triangle56_2 at Left 130, this matches a placed piece
                                    ' at Left 160 on the same Top.
                                    If triangle56_2.Left + 30 = ctrl3.Left And triangle56_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle56_2.Top = triangle56_1.Top
                                            triangle56_2.Left = triangle56_1.Left
                                            triangle56_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' Overlap guard once more, now at the spot under the upper piece, or at the drop point
            ' when trg3 is 0.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle56_2.Top = ctrl4.Top And triangle56_2.Left = ctrl4.Left And ctrl4.Name <> "triangle56_2" Then
                                    triangle56_2.Enabled = True
                                    triangle56_2.Top = triangle56_1.Top
                                    triangle56_2.Left = triangle56_1.Left
                                    triangle56_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the lower snap. Row one pairs chiffre2b with chiffre1h, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d, under the
            ' same operation rules as before.
            If trg3 = 1 Then
                Dim troisiemecalcul As calculseul = New calculseul
                troisiemecalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    troisiemecalcul.chiffre1.Text = chiffre2b
                    troisiemecalcul.chiffre2.Text = chiffre1h
                    troisiemecalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        troisiemecalcul.chiffre1.Text = chiffre2b
                        troisiemecalcul.chiffre2.Text = chiffre1h
                    Else
                        troisiemecalcul.chiffre1.Text = chiffre1h
                        troisiemecalcul.chiffre2.Text = chiffre2b
                    End If
                    troisiemecalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        troisiemecalcul.chiffre1.Text = chiffre2b
                        troisiemecalcul.chiffre2.Text = chiffre1h
                    Else
                        troisiemecalcul.chiffre1.Text = chiffre1h
                        troisiemecalcul.chiffre2.Text = chiffre2b
                    End If
                    troisiemecalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        troisiemecalcul.chiffre1.Text = chiffre2b
                        troisiemecalcul.chiffre2.Text = chiffre1h
                    Else
                        troisiemecalcul.chiffre1.Text = chiffre1h
                        troisiemecalcul.chiffre2.Text = chiffre2b
                    End If
                    troisiemecalcul.signe1.Text = ":"
                End If
                ' Row two here uses the left-hand neighbour's chiffre3d and is filled only when
                ' trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        troisiemecalcul.chiffre3.Text = chiffre3d
                        troisiemecalcul.chiffre4.Text = chiffre1g
                        troisiemecalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            troisiemecalcul.chiffre3.Text = chiffre3d
                            troisiemecalcul.chiffre4.Text = chiffre1g
                        Else
                            troisiemecalcul.chiffre3.Text = chiffre1g
                            troisiemecalcul.chiffre4.Text = chiffre3d
                        End If
                        troisiemecalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            troisiemecalcul.chiffre3.Text = chiffre3d
                            troisiemecalcul.chiffre4.Text = chiffre1g
                        Else
                            troisiemecalcul.chiffre3.Text = chiffre1g
                            troisiemecalcul.chiffre4.Text = chiffre3d
                        End If
                        troisiemecalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            troisiemecalcul.chiffre3.Text = chiffre3d
                            troisiemecalcul.chiffre4.Text = chiffre1g
                        Else
                            troisiemecalcul.chiffre3.Text = chiffre1g
                            troisiemecalcul.chiffre4.Text = chiffre3d
                        End If
                        troisiemecalcul.signe2.Text = ":"
                    End If
                End If
                ' Row three here uses the right-hand neighbour's chiffre4g against chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        troisiemecalcul.chiffre5.Text = chiffre4g
                        troisiemecalcul.chiffre6.Text = chiffre1d
                        troisiemecalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            troisiemecalcul.chiffre5.Text = chiffre4g
                            troisiemecalcul.chiffre6.Text = chiffre1d
                        Else
                            troisiemecalcul.chiffre5.Text = chiffre1d
                            troisiemecalcul.chiffre6.Text = chiffre4g
                        End If
                        troisiemecalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            troisiemecalcul.chiffre5.Text = chiffre4g
                            troisiemecalcul.chiffre6.Text = chiffre1d
                        Else
                            troisiemecalcul.chiffre5.Text = chiffre1d
                            troisiemecalcul.chiffre6.Text = chiffre4g
                        End If
                        troisiemecalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            troisiemecalcul.chiffre5.Text = chiffre4g
                            troisiemecalcul.chiffre6.Text = chiffre1d
                        Else
                            troisiemecalcul.chiffre5.Text = chiffre1d
                            troisiemecalcul.chiffre6.Text = chiffre4g
                        End If
                        troisiemecalcul.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    troisiemecalcul.chiffre3.Text = "/"
                    troisiemecalcul.chiffre4.Text = "/"
                    troisiemecalcul.resultat2.Text = "/"
                    troisiemecalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    troisiemecalcul.chiffre5.Text = "/"
                    troisiemecalcul.chiffre6.Text = "/"
                    troisiemecalcul.resultat3.Text = "/"
                    troisiemecalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    troisiemecalcul.total.Text = "/"
                    troisiemecalcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    troisiemecalcul.m1.Text = nombrechiffre & " x"
                    troisiemecalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        troisiemecalcul.m3.Text = nombrechiffre & " x"
                        troisiemecalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        troisiemecalcul.m5.Text = nombrechiffre & " x"
                        troisiemecalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, and no reject or overlap branch exited early, so the piece goes back
        ' to triangle56_1's position without a form or a count.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle56_2.Top = triangle56_1.Top
            triangle56_2.Left = triangle56_1.Left
        End If
        ' Counts successful placements. At most one trg flag can be 1, because each later attempt
        ' runs only when the earlier ones did not snap, so one drop adds exactly 1 to
        ' compteurtriangle and to the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
