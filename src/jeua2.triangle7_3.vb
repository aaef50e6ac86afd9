' Handles the release of the draggable piece triangle7_3 on Panel1. A right release swaps it for
' triangle7_4; any other release tries to attach it next to a locked piece. Three tries run in
' order (target on its left, on its right, then below), each later try only when the earlier ones
' attached nothing. Colour and value lookups pass through shared Module2 fields: couleur1 or
' chiffre is set, couleur_triangle or chiffrage is called, and couleur, chiffred, chiffreg or
' chiffreh is read back. A successful attach opens a calculseul form of operand pairs and bumps
' the counter; a mismatch sends the piece to triangle7_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle7_3_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_3.MouseUpEvent
        ' A right-button release hides this piece and shows triangle7_4 in its place, brought to
        ' the front so no other piece covers it. The rest of the handler does not run for this
        ' release.
        If e.button = 2 Then
            triangle7_3.Visible = False
            triangle7_4.Visible = True
            triangle7_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown, yet the attach logic below runs for every button
        ' other than the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record what this release achieved. trg1, trg2 and trg3 mark which try
        ' locked the piece. The trd and trh flags mark that a touching neighbour also matched.
        ' They must start at zero because later tries, the form filling and the final counter test
        ' them.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0
        ' or g
        Module2.chiffre1g = 2
        Module2.chiffre1d = 3
        Module2.chiffre1b = 5
        ' Try 1 looks for a locked piece on the left. Only names with an even suffix of 2, 4 or 6
        ' are built, from triangle1_2 to triangle61_6. triangle7_3 has an odd suffix, so this scan
        ' can never pick the moving piece itself. Each built name costs a full pass over
        ' Panel1.Controls.
        For Module2.a = 1 To 61
            For Module2.b = 2 To 6 Step 2
                Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                ' The loop variable is the shared field Module2.ctrl, so these loops overwrite
                ' whatever another routine left there.
                For Each Module2.ctrl In Me.Panel1.Controls
                    If Module2.ctrl.Name = Module2.triangle Then
                        ' Only locked (disabled) pieces count as targets, and only those whose top
                        ' lies more than one piece height above socle1's top. Pieces resting at
                        ' the base are never attached to.
                        If Module2.ctrl.Enabled = False And Module2.ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example, "triangle12_4" gives the key "coul12_4d", naming that
                            ' piece's d side. couleur_triangle is then called, and couleur is
                            ' tested right after it.
                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the target, at the same height. For example, a
                            ' target at Left 100, Top 200 accepts Left 120..140 and Top 190..210.
                            If triangle7_3.Top - Module2.ctrl.Top <= 10 And triangle7_3.Top - Module2.ctrl.Top >= -10 And triangle7_3.Left - (Module2.ctrl.Left + 30) <= 10 And triangle7_3.Left - (Module2.ctrl.Left + 30) >= -10 Then
                                ' The target's d side must have colour 1 or 4. Any other colour
                                ' rejects the drop.
                                If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                    Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                                    ' chiffrage is driven by Module2.chiffre, and its result in
                                    ' chiffred is copied into chiffre2d, the field the form shows
                                    ' in row 1 for this try.
                                    Call chiffrage()
                                    Module2.chiffre2d = Module2.chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' checks below use exact equality instead of a tolerance.
                                    ' Disabling the piece marks it as locked in the same sense the
                                    ' scans here test.
                                    triangle7_3.Top = Module2.ctrl.Top
                                    triangle7_3.Left = Module2.ctrl.Left + 30
                                    triangle7_3.Enabled = False

                                    Module2.trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle7_2's
                                    ' position. Exit Sub then skips the other tries, the overlap
                                    ' check, the form and the counter.
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece locked right of a target, this checks for a locked piece already touching
        ' its right side. That piece sits exactly 30 pixels further right at the same Top, and its
        ' g side must have colour 2 or 4; its value becomes chiffre3g.
        If Module2.trg1 = 1 Then
            ' 1 or d
            For Module2.c = 1 To 61
                For Module2.d = 2 To 6 Step 2
                    Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
                    For Each Module2.ctrl2 In Me.Panel1.Controls
                        If Module2.ctrl2.Name = Module2.triangle2 Then
                            If Module2.ctrl2.Enabled = False Then
                                ' Same key scheme, with the suffix g for the neighbour's left
                                ' side. For example, "triangle9_2" gives "coul9_2g".
                                Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Exact equality works here because the piece was just snapped to
                                ' whole offsets of the target.
                                If triangle7_3.Left + 30 = Module2.ctrl2.Left And triangle7_3.Top = Module2.ctrl2.Top Then
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        Module2.chiffre3g = Module2.chiffreg
                                        Module2.trd1 = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        triangle7_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks for a locked piece directly below, exactly 53 pixels down at the same Left.
        ' Its h side must have colour 3 or 4; its value becomes chiffre4h and sets trh1.
        If Module2.trg1 = 1 Then
            ' 1 or h
            For Module2.f = 1 To 61
                For Module2.g = 2 To 6 Step 2
                    Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                    For Each Module2.ctrl3 In Me.Panel1.Controls
                        If Module2.ctrl3.Name = Module2.triangle3 Then
                            If Module2.ctrl3.Enabled = False Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle7_3.Top + 53 = Module2.ctrl3.Top And triangle7_3.Left = Module2.ctrl3.Left Then
                                    If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        Module2.chiffre4h = Module2.chiffreh
                                        Module2.trh1 = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        triangle7_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' 1
        For Module2.h = 1 To 61
            ' This overlap check runs whether or not try 1 attached. It scans the odd suffixes 1,
            ' 3 and 5 for a locked piece at exactly this piece's Top and Left, meaning the spot is
            ' taken. In that case the piece is unlocked and sent home.
            For Module2.i = 1 To 5 Step 2
                Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                For Each Module2.ctrl4 In Me.Panel1.Controls
                    If Module2.ctrl4.Name = Module2.triangle4 Then
                        If Module2.ctrl4.Enabled = False Then
                            ' The name test excludes triangle7_3 itself, which after a snap is
                            ' locked and would always match its own position.
                            If triangle7_3.Top = Module2.ctrl4.Top And triangle7_3.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle7_3" Then
                                triangle7_3.Enabled = True
                                triangle7_3.Top = triangle7_2.Top
                                triangle7_3.Left = triangle7_2.Left
                                triangle7_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Try 1 attached, so a new calculseul form is shown and filled. Row 1 pairs the target's d
        ' value chiffre2d with this piece's chiffre1g. The layout depends on operation: 1 adds in
        ' fixed order, 2 and 4 put the larger operand first, and 3 picks the order at random.
        If Module2.trg1 = 1 Then
            Dim calculseul As calculseul = New calculseul
            calculseul.Show()
            If Module2.operation = 1 Then
                calculseul.chiffre1.Text = Module2.chiffre2d
                calculseul.chiffre2.Text = Module2.chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf Module2.operation = 2 Then
                ' For example, chiffre2d 7 with chiffre1g 2 shows 7 - 2, while chiffre2d 1 shows 2
                ' - 1.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    calculseul.chiffre1.Text = Module2.chiffre2d
                    calculseul.chiffre2.Text = Module2.chiffre1g
                Else
                    calculseul.chiffre1.Text = Module2.chiffre1g
                    calculseul.chiffre2.Text = Module2.chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf Module2.operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Rnd *
                ' 2 + 1 lies in [1, 3) and Int gives mul 1 or 2 with equal chance, choosing which
                ' operand is written first.
                Randomize()
                Module2.mul = Int(Rnd() * 2 + 1)
                If Module2.mul = 1 Then
                    calculseul.chiffre1.Text = Module2.chiffre2d
                    calculseul.chiffre2.Text = Module2.chiffre1g
                Else
                    calculseul.chiffre1.Text = Module2.chiffre1g
                    calculseul.chiffre2.Text = Module2.chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf Module2.operation = 4 Then
                ' Division orders the operands the same way as subtraction: the larger by the >
                ' comparison goes first.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    calculseul.chiffre1.Text = Module2.chiffre2d
                    calculseul.chiffre2.Text = Module2.chiffre1g
                Else
                    calculseul.chiffre1.Text = Module2.chiffre1g
                    calculseul.chiffre2.Text = Module2.chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's g value chiffre3g with this piece's d value
            ' chiffre1d. It is filled only when that neighbour matched.
            If Module2.trd1 = 1 Then

                If Module2.operation = 1 Then
                    calculseul.chiffre3.Text = Module2.chiffre3g
                    calculseul.chiffre4.Text = Module2.chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        calculseul.chiffre3.Text = Module2.chiffre3g
                        calculseul.chiffre4.Text = Module2.chiffre1d
                    Else
                        calculseul.chiffre3.Text = Module2.chiffre1d
                        calculseul.chiffre4.Text = Module2.chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int(Rnd() * 2 + 1)
                    If Module2.mul = 1 Then
                        calculseul.chiffre3.Text = Module2.chiffre3g
                        calculseul.chiffre4.Text = Module2.chiffre1d
                    Else
                        calculseul.chiffre3.Text = Module2.chiffre1d
                        calculseul.chiffre4.Text = Module2.chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        calculseul.chiffre3.Text = Module2.chiffre3g
                        calculseul.chiffre4.Text = Module2.chiffre1d
                    Else
                        calculseul.chiffre3.Text = Module2.chiffre1d
                        calculseul.chiffre4.Text = Module2.chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h value chiffre4h with this piece's b value
            ' chiffre1b.
            If Module2.trh1 = 1 Then
                If Module2.operation = 1 Then
                    calculseul.chiffre5.Text = Module2.chiffre4h
                    calculseul.chiffre6.Text = Module2.chiffre1b
                    calculseul.signe3.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        calculseul.chiffre5.Text = Module2.chiffre4h
                        calculseul.chiffre6.Text = Module2.chiffre1b
                    Else
                        calculseul.chiffre5.Text = Module2.chiffre1b
                        calculseul.chiffre6.Text = Module2.chiffre4h
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int(Rnd() * 2 + 1)
                    If Module2.mul = 1 Then
                        calculseul.chiffre5.Text = Module2.chiffre4h
                        calculseul.chiffre6.Text = Module2.chiffre1b
                    Else
                        calculseul.chiffre5.Text = Module2.chiffre1b
                        calculseul.chiffre6.Text = Module2.chiffre4h
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        calculseul.chiffre5.Text = Module2.chiffre4h
                        calculseul.chiffre6.Text = Module2.chiffre1b
                    Else
                        calculseul.chiffre5.Text = Module2.chiffre1b
                        calculseul.chiffre6.Text = Module2.chiffre4h
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows "/" in both operands and in its answer box,
            ' and that box is disabled so it takes no input.
            If Module2.trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If Module2.trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With both extra rows empty, only row 1 remains, so the total box is blanked and
            ' disabled as well.
            If Module2.trd1 = 0 And Module2.trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every filled operand gets a label of nombrechiffre
            ' followed by " x". m1 and m2 are always set; m3 to m6 are set only for rows that were
            ' filled.
            If Module2.chiffremultiple = 1 Then
                calculseul.m1.Text = Module2.nombrechiffre & " x"
                calculseul.m2.Text = Module2.nombrechiffre & " x"
                If Module2.trd1 = 1 Then
                    calculseul.m3.Text = Module2.nombrechiffre & " x"
                    calculseul.m4.Text = Module2.nombrechiffre & " x"
                End If
                If Module2.trh1 = 1 Then
                    calculseul.m5.Text = Module2.nombrechiffre & " x"
                    calculseul.m6.Text = Module2.nombrechiffre & " x"
                End If
            End If
        End If
        ' or g
        If Module2.trg1 = 0 Then
            ' Try 2 runs only when try 1 attached nothing and looks for a locked piece on the
            ' right. The piece must lie about 30 pixels left of it within 10 pixels. For example,
            ' a target at Left 100 accepts Left 60..80. The target's g side must have colour 2 or
            ' 4.
            For Module2.a = 1 To 61
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                    For Each Module2.ctrl In Me.Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < socle1.Top - triangle1_1.Height Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle7_3.Top - Module2.ctrl.Top <= 10 And triangle7_3.Top - Module2.ctrl.Top >= -10 And triangle7_3.Left - (Module2.ctrl.Left - 30) <= 10 And triangle7_3.Left - (Module2.ctrl.Left - 30) >= -10 Then
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        Module2.chiffre2g = Module2.chiffreg
                                        triangle7_3.Top = Module2.ctrl.Top
                                        triangle7_3.Left = Module2.ctrl.Left - 30
                                        triangle7_3.Enabled = False
                                        Module2.trg2 = 1
                                        ' gauche is set here only, and this handler never sets it
                                        ' back to 0.
                                        Module2.gauche = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This mirrors try 1's neighbour check. A locked piece exactly 30 pixels further left
            ' must show a d side of colour 1 or 4; its value becomes chiffre3d and sets trd2.
            If Module2.trg2 = 1 Then
                ' 1 or d
                For Module2.c = 1 To 61
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
                        For Each Module2.ctrl2 In Me.Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Module2.ctrl2.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle7_3.Left - 30 = Module2.ctrl2.Left And triangle7_3.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd2 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Below-neighbour check as in try 1, again requiring colour 3 or 4 and filling
            ' chiffre4h, this time with trh2.
            If Module2.trg2 = 1 Then
                ' 1 or h
                For Module2.f = 1 To 61
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                        For Each Module2.ctrl3 In Me.Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Module2.ctrl3.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle7_3.Top + 53 = Module2.ctrl3.Top And triangle7_3.Left = Module2.ctrl3.Left Then
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            Module2.chiffre4h = Module2.chiffreh
                                            Module2.trh2 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' 2
            For Module2.h = 1 To 61
                ' Same overlap check as after try 1, now applied to the position try 2 may have
                ' snapped to.
                For Module2.i = 1 To 5 Step 2
                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                    For Each Module2.ctrl4 In Me.Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Module2.ctrl4.Enabled = False Then
                                If triangle7_3.Top = Module2.ctrl4.Top And triangle7_3.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle7_3" Then
                                    triangle7_3.Enabled = True
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    triangle7_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for try 2, using the same operation rules as try 1. Row 1 pairs the target's g
            ' value chiffre2g with this piece's d value chiffre1d. Row 2 pairs the left
            ' neighbour's chiffre3d with chiffre1g. Row 3 pairs chiffre4h with chiffre1b.
            If Module2.trg2 = 1 Then
                Dim calculseul As calculseul = New calculseul
                calculseul.Show()
                If Module2.operation = 1 Then
                    calculseul.chiffre1.Text = Module2.chiffre2g
                    calculseul.chiffre2.Text = Module2.chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        calculseul.chiffre1.Text = Module2.chiffre2g
                        calculseul.chiffre2.Text = Module2.chiffre1d
                    Else
                        calculseul.chiffre1.Text = Module2.chiffre1d
                        calculseul.chiffre2.Text = Module2.chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int(Rnd() * 2 + 1)
                    If Module2.mul = 1 Then
                        calculseul.chiffre1.Text = Module2.chiffre2g
                        calculseul.chiffre2.Text = Module2.chiffre1d
                    Else
                        calculseul.chiffre1.Text = Module2.chiffre1d
                        calculseul.chiffre2.Text = Module2.chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        calculseul.chiffre1.Text = Module2.chiffre2g
                        calculseul.chiffre2.Text = Module2.chiffre1d
                    Else
                        calculseul.chiffre1.Text = Module2.chiffre1d
                        calculseul.chiffre2.Text = Module2.chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbour matched in try 2.
                If Module2.trd2 = 1 Then
                    If Module2.operation = 1 Then
                        calculseul.chiffre3.Text = Module2.chiffre3d
                        calculseul.chiffre4.Text = Module2.chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculseul.chiffre3.Text = Module2.chiffre3d
                            calculseul.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculseul.chiffre3.Text = Module2.chiffre1g
                            calculseul.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int(Rnd() * 2 + 1)
                        If Module2.mul = 1 Then
                            calculseul.chiffre3.Text = Module2.chiffre3d
                            calculseul.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculseul.chiffre3.Text = Module2.chiffre1g
                            calculseul.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculseul.chiffre3.Text = Module2.chiffre3d
                            calculseul.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculseul.chiffre3.Text = Module2.chiffre1g
                            calculseul.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If Module2.trh2 = 1 Then
                    If Module2.operation = 1 Then
                        calculseul.chiffre5.Text = Module2.chiffre4h
                        calculseul.chiffre6.Text = Module2.chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculseul.chiffre5.Text = Module2.chiffre4h
                            calculseul.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculseul.chiffre5.Text = Module2.chiffre1b
                            calculseul.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int(Rnd() * 2 + 1)
                        If Module2.mul = 1 Then
                            calculseul.chiffre5.Text = Module2.chiffre4h
                            calculseul.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculseul.chiffre5.Text = Module2.chiffre1b
                            calculseul.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculseul.chiffre5.Text = Module2.chiffre4h
                            calculseul.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculseul.chiffre5.Text = Module2.chiffre1b
                            calculseul.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Same blanking of unmatched rows as for try 1, keyed on trd2 and trh2.
                If Module2.trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If Module2.trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If Module2.trd2 = 0 And Module2.trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' Prefix labels as in try 1, limited to the rows that try 2 filled.
                If Module2.chiffremultiple = 1 Then
                    calculseul.m1.Text = Module2.nombrechiffre & " x"
                    calculseul.m2.Text = Module2.nombrechiffre & " x"
                    If Module2.trd2 = 1 Then
                        calculseul.m3.Text = Module2.nombrechiffre & " x"
                        calculseul.m4.Text = Module2.nombrechiffre & " x"
                    End If
                    If Module2.trh2 = 1 Then
                        calculseul.m5.Text = Module2.nombrechiffre & " x"
                        calculseul.m6.Text = Module2.nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Try 3 runs only when neither side try attached, and looks for a target below. The piece
        ' must sit about 53 pixels above it at the same Left, within 10 pixels each way. The
        ' target's h side must have colour 3 or 4.
        If Module2.trg1 = 0 And Module2.trg2 = 0 Then
            For Module2.a = 1 To 61
                For Module2.b = 2 To 6 Step 2
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                    For Each Module2.ctrl In Me.Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < socle1.Top - triangle1_1.Height Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' Top - target.Top + 53 is near zero when Top is about target.Top
                                ' - 53. For example, a target at Top 300 accepts Top 237..257.
                                If triangle7_3.Top - Module2.ctrl.Top + 53 <= 10 And triangle7_3.Top - Module2.ctrl.Top + 53 >= -10 And triangle7_3.Left - Module2.ctrl.Left <= 10 And triangle7_3.Left - Module2.ctrl.Left >= -10 Then
                                    If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        Module2.chiffre2h = Module2.chiffreh
                                        ' The piece is placed exactly 53 pixels above the target,
                                        ' the offset the neighbour checks below rely on.
                                        triangle7_3.Top = Module2.ctrl.Top - 53
                                        triangle7_3.Left = Module2.ctrl.Left
                                        triangle7_3.Enabled = False
                                        Module2.trg3 = 1
                                    Else
                                        triangle7_3.Top = triangle7_2.Top
                                        triangle7_3.Left = triangle7_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' A locked piece exactly 30 pixels left must show a d side of colour 1 or 4. Its value
            ' becomes chiffre3d and sets trd3.
            If Module2.trg3 = 1 Then
                ' 1 or d
                For Module2.c = 1 To 61
                    For Module2.d = 2 To 6 Step 2
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
                        For Each Module2.ctrl2 In Me.Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Module2.ctrl2.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle7_3.Left - 30 = Module2.ctrl2.Left And triangle7_3.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 1 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd3 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A locked piece exactly 30 pixels right must show a g side of colour 2 or 4. Its
            ' value becomes chiffre3g, and it sets trd3, the same flag the left check sets.
            If Module2.trg3 = 1 Then
                ' 1 or g
                For Module2.f = 1 To 61
                    For Module2.g = 2 To 6 Step 2
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                        For Each Module2.ctrl3 In Me.Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Module2.ctrl3.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle7_3.Left + 30 = Module2.ctrl3.Left And triangle7_3.Top = Module2.ctrl3.Top Then
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            Module2.chiffre3g = Module2.chiffreg
                                            Module2.trd3 = 1
                                        Else
                                            triangle7_3.Top = triangle7_2.Top
                                            triangle7_3.Left = triangle7_2.Left
                                            triangle7_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' 3
            For Module2.h = 1 To 61
                ' Same overlap check, applied to the position try 3 may have snapped to.
                For Module2.i = 1 To 5 Step 2
                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                    For Each Module2.ctrl4 In Me.Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Module2.ctrl4.Enabled = False Then
                                If triangle7_3.Top = Module2.ctrl4.Top And triangle7_3.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle7_3" Then
                                    triangle7_3.Enabled = True
                                    triangle7_3.Top = triangle7_2.Top
                                    triangle7_3.Left = triangle7_2.Left
                                    triangle7_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for try 3. Row 1 pairs the lower target's h value chiffre2h with this piece's
            ' chiffre1b. Rows 2 and 3 follow trd3 and trh3 under the same operation rules as the
            ' other tries.
            If Module2.trg3 = 1 Then
                Dim calculseul As calculseul = New calculseul
                calculseul.Show()
                If Module2.operation = 1 Then
                    calculseul.chiffre1.Text = Module2.chiffre2h
                    calculseul.chiffre2.Text = Module2.chiffre1b
                    calculseul.signe1.Text = "+"
                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        calculseul.chiffre1.Text = Module2.chiffre2h
                        calculseul.chiffre2.Text = Module2.chiffre1b
                    Else
                        calculseul.chiffre1.Text = Module2.chiffre1b
                        calculseul.chiffre2.Text = Module2.chiffre2h
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int(Rnd() * 2 + 1)
                    If Module2.mul = 1 Then
                        calculseul.chiffre1.Text = Module2.chiffre2h
                        calculseul.chiffre2.Text = Module2.chiffre1b
                    Else
                        calculseul.chiffre1.Text = Module2.chiffre1b
                        calculseul.chiffre2.Text = Module2.chiffre2h
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        calculseul.chiffre1.Text = Module2.chiffre2h
                        calculseul.chiffre2.Text = Module2.chiffre1b
                    Else
                        calculseul.chiffre1.Text = Module2.chiffre1b
                        calculseul.chiffre2.Text = Module2.chiffre2h
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If Module2.trd3 = 1 Then
                    If Module2.operation = 1 Then
                        calculseul.chiffre3.Text = Module2.chiffre3d
                        calculseul.chiffre4.Text = Module2.chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculseul.chiffre3.Text = Module2.chiffre3d
                            calculseul.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculseul.chiffre3.Text = Module2.chiffre1g
                            calculseul.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int(Rnd() * 2 + 1)
                        If Module2.mul = 1 Then
                            calculseul.chiffre3.Text = Module2.chiffre3d
                            calculseul.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculseul.chiffre3.Text = Module2.chiffre1g
                            calculseul.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            calculseul.chiffre3.Text = Module2.chiffre3d
                            calculseul.chiffre4.Text = Module2.chiffre1g
                        Else
                            calculseul.chiffre3.Text = Module2.chiffre1g
                            calculseul.chiffre4.Text = Module2.chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                If Module2.trh3 = 1 Then
                    If Module2.operation = 1 Then
                        calculseul.chiffre5.Text = Module2.chiffre4h
                        calculseul.chiffre6.Text = Module2.chiffre1b
                        calculseul.signe3.Text = "+"
                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculseul.chiffre5.Text = Module2.chiffre4h
                            calculseul.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculseul.chiffre5.Text = Module2.chiffre1b
                            calculseul.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int(Rnd() * 2 + 1)
                        If Module2.mul = 1 Then
                            calculseul.chiffre5.Text = Module2.chiffre4h
                            calculseul.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculseul.chiffre5.Text = Module2.chiffre1b
                            calculseul.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            calculseul.chiffre5.Text = Module2.chiffre4h
                            calculseul.chiffre6.Text = Module2.chiffre1b
                        Else
                            calculseul.chiffre5.Text = Module2.chiffre1b
                            calculseul.chiffre6.Text = Module2.chiffre4h
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Same blanking of unmatched rows, keyed on trd3 and trh3.
                If Module2.trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If Module2.trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If
                If Module2.trd3 = 0 And Module2.trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                If Module2.chiffremultiple = 1 Then
                    calculseul.m1.Text = Module2.nombrechiffre & " x"
                    calculseul.m2.Text = Module2.nombrechiffre & " x"
                    If Module2.trd3 = 1 Then
                        calculseul.m3.Text = Module2.nombrechiffre & " x"
                        calculseul.m4.Text = Module2.nombrechiffre & " x"
                    End If
                    If Module2.trh3 = 1 Then
                        calculseul.m5.Text = Module2.nombrechiffre & " x"
                        calculseul.m6.Text = Module2.nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter shown in compteur grows by one for each release that locked the piece in
        ' some try. Releases that left through Exit Sub never reach this point.
        If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            compteur.Text = Module2.compteurtriangle
        End If
        ' No try attached, so the piece returns to triangle7_2's position. This handler did not
        ' disable it on this path.
        If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then
            triangle7_3.Top = triangle7_2.Top
            triangle7_3.Left = triangle7_2.Left
        End If
    End Sub
End Class
