' Handles the mouse release on the draggable piece triangle26_1 inside Panel1. The right button
' swaps it for its twin triangle26_2, while other releases try to snap it against a triangle
' already locked on the board. Three placements are tried in turn: a fixed anchor on its left,
' then one on its right, then one below it. Each accepted anchor leads to checks of the other
' neighbours at exact pixel offsets, using couleur_triangle and chiffrage through the shared
' fields couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh. A mismatched colour or an
' overlap sends the piece back to triangle26_2's position and ends the handler. On success a
' calculseul form shows number pairs built from the neighbours' edge values and this piece's
' values 8, 5 and 4, and compteurtriangle grows by one.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle26_1. Its results leave only through fields, the
    ''' piece's position and Enabled state, and a new calculseul form. The nine trg/trd/trh flags
    ''' record which anchors and neighbours matched during this release, and they steer every later
    ''' block.
    ''' </summary>
    Private Sub triangle26_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_1.MouseUpEvent

        ' Button 2 only swaps the visible piece for triangle26_2 and raises that twin above the
        ' other controls in the panel. No placement is tried and the counter is left alone.
        If e.button = 2 Then
            triangle26_1.Visible = False
            triangle26_2.Visible = True
            triangle26_2.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears the drag flag. The placement logic below runs for any button but the
        ' right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are cleared before any search so that every test below sees only matches from
        ' this release. trgN marks the anchor found in scenario N; trdN and trhN mark extra
        ' neighbours found after that anchor.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0

        ' This piece's own values, each paired later with the value a neighbour exposes on the
        ' touching edge: chiffre1g (8) with a left neighbour's d value, chiffre1d (5) with a right
        ' neighbour's g value, chiffre1b (4) with a lower neighbour's h value.
        chiffre1g = 8 : chiffre1d = 5 : chiffre1b = 4
        ' Scenario 1 looks for a locked anchor that puts the piece about 30 px to its right. Names
        ' are rebuilt for a = 1..61 with suffixes 2, 4 and 6 only, and each name is compared
        ' against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Candidate names are generated, not read from the controls. A control outside
                ' triangle1..triangle61, or with an odd suffix, is never an anchor here.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as locked in place; this handler disables
                        ' triangle26_1 itself when it snaps. Only anchors whose Top lies above
                        ' socle1.Top minus one triangle height qualify, and the exact-offset
                        ' neighbour scans further down skip this height test.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' "triangle12_4" gives "coul12_4d". couleur1 is set just before
                            ' couleur_triangle is called and couleur is tested right after, so
                            ' these steps must stay in this order.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A ±10 px box around the spot 30 px right of the anchor. Example:
                            ' anchor at Left 200, Top 100 and a drop at Left 236, Top 95 give 236
                            ' - 230 = 6 and 95 - 100 = -5. Both are in range, so the piece snaps
                            ' to Left 230, Top 100.
                            If (triangle26_1.Top - ctrl.Top <= 10 And triangle26_1.Top - ctrl.Top >= -10 And triangle26_1.Left - (ctrl.Left + 30) <= 10 And triangle26_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour codes 2 or 4 accept the anchor on this side, and any
                                ' other value rejects the drop at once. The loop keeps scanning
                                ' after a match, so a later anchor within range of the new
                                ' position can overwrite chiffre2d and the snap.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre follows the same name pattern as couleur1. chiffred,
                                    ' read right after chiffrage, becomes the operand paired with
                                    ' chiffre1g in row 1 of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle26_1.Top = ctrl.Top
                                    triangle26_1.Left = ctrl.Left + 30
                                    ' Disabling locks the piece; the scans in this handler treat
                                    ' disabled triangles as placed.
                                    triangle26_1.Enabled = False
                                    ' trg1 = 1 opens the neighbour scans and the form of scenario
                                    ' 1, and keeps scenarios 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' On a rejected colour the piece jumps back to its twin's
                                    ' position and the handler ends, so no form opens and the
                                    ' counter stays unchanged.
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-hand neighbour check for scenario 1. A locked triangle exactly 30 px to the
        ' right on the same row must expose colour 3 or 4 on its g side. Exact equality is used
        ' instead of the ±10 box because the piece now sits on the anchor's exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece at Left 230, Top 100, only a locked
                                ' triangle at Left 260, Top 100 is taken.
                                If (triangle26_1.Left + 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2, paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        triangle26_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The lower neighbour check. A locked triangle whose Top is exactly 53 px greater, at the
        ' same Left, must show colour 1 or 4 on its h side. Its value goes to chiffre4h, to be
        ' paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: the piece at Top 100, Left 230 matches a triangle at
                                ' Top 153, Left 230.
                                If (triangle26_1.Top + 53 = ctrl3.Top And triangle26_1.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        triangle26_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap test on odd suffixes 1, 3 and 5. If a locked triangle occupies exactly the
        ' piece's Top and Left, the drop is cancelled. The name test excludes triangle26_1 itself,
        ' which would otherwise match as soon as it was disabled by the snap. This test also runs
        ' when no anchor was found, against the raw drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle26_1" Then
                                ' Cancelling here comes after the flags were set but before the
                                ' form and the counter update, so the earlier matches have no
                                ' effect.
                                triangle26_1.Enabled = True
                                triangle26_1.Top = triangle26_2.Top
                                triangle26_1.Left = triangle26_2.Left
                                triangle26_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The exercise form is built only when scenario 1 found its anchor. Row 1 always pairs
        ' chiffre2d with chiffre1g. Rows 2 and 3 are filled only if their neighbour flags are set;
        ' otherwise they are blanked further down.
        If trg1 = 1 Then
            Dim zc3 As New calculseul
            ' Show is modeless, so the handler keeps filling the form's fields after it is already
            ' on screen.
            zc3.Show()
            ' operation chooses the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division (shown as ':'). Any other value leaves this row's operands and sign
            ' untouched.
            If operation = 1 Then
                zc3.chiffre1.Text = chiffre2d
                zc3.chiffre2.Text = chiffre1g
                zc3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first, so the expected answer is not
                ' negative. On a tie the else branch puts chiffre1g first, which gives the same
                ' pair. Example: chiffre2d = 3 with chiffre1g = 8 displays 8 - 3.
                If chiffre2d > chiffre1g Then
                    zc3.chiffre1.Text = chiffre2d
                    zc3.chiffre2.Text = chiffre1g
                Else
                    zc3.chiffre1.Text = chiffre1g
                    zc3.chiffre2.Text = chiffre2d
                End If
                zc3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Operand order does not change a product, so it is randomised. Rnd returns a
                ' value in [0, 1), so Int(2 * Rnd() + 1) yields 1 or 2. Randomize without an
                ' argument reseeds from the system timer.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    zc3.chiffre1.Text = chiffre2d
                    zc3.chiffre2.Text = chiffre1g
                Else
                    zc3.chiffre1.Text = chiffre1g
                    zc3.chiffre2.Text = chiffre2d
                End If
                zc3.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first; for example, 2 and 8 display as 8 :
                ' 2.
                If chiffre2d > chiffre1g Then
                    zc3.chiffre1.Text = chiffre2d
                    zc3.chiffre2.Text = chiffre1g
                Else
                    zc3.chiffre1.Text = chiffre1g
                    zc3.chiffre2.Text = chiffre2d
                End If
                zc3.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d (5), using
            ' the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    zc3.chiffre3.Text = chiffre3g
                    zc3.chiffre4.Text = chiffre1d
                    zc3.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        zc3.chiffre3.Text = chiffre3g
                        zc3.chiffre4.Text = chiffre1d
                    Else
                        zc3.chiffre3.Text = chiffre1d
                        zc3.chiffre4.Text = chiffre3g
                    End If
                    zc3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        zc3.chiffre3.Text = chiffre3g
                        zc3.chiffre4.Text = chiffre1d
                    Else
                        zc3.chiffre3.Text = chiffre1d
                        zc3.chiffre4.Text = chiffre3g
                    End If
                    zc3.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        zc3.chiffre3.Text = chiffre3g
                        zc3.chiffre4.Text = chiffre1d
                    Else
                        zc3.chiffre3.Text = chiffre1d
                        zc3.chiffre4.Text = chiffre3g
                    End If
                    zc3.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b (4), again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    zc3.chiffre5.Text = chiffre4h
                    zc3.chiffre6.Text = chiffre1b
                    zc3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        zc3.chiffre5.Text = chiffre4h
                        zc3.chiffre6.Text = chiffre1b
                    Else
                        zc3.chiffre5.Text = chiffre1b
                        zc3.chiffre6.Text = chiffre4h
                    End If
                    zc3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        zc3.chiffre5.Text = chiffre4h
                        zc3.chiffre6.Text = chiffre1b
                    Else
                        zc3.chiffre5.Text = chiffre1b
                        zc3.chiffre6.Text = chiffre4h
                    End If
                    zc3.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        zc3.chiffre5.Text = chiffre4h
                        zc3.chiffre6.Text = chiffre1b
                    Else
                        zc3.chiffre5.Text = chiffre1b
                        zc3.chiffre6.Text = chiffre4h
                    End If
                    zc3.signe3.Text = ":"
                End If
            End If
            ' Rows whose neighbour was not found show "/" in both operands and the answer box, and
            ' that answer box is disabled so it cannot take input.
            If trd1 = 0 Then
                zc3.chiffre3.Text = "/"
                zc3.chiffre4.Text = "/"
                zc3.resultat2.Text = "/"
                zc3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                zc3.chiffre5.Text = "/"
                zc3.chiffre6.Text = "/"
                zc3.resultat3.Text = "/"
                zc3.resultat3.Enabled = False
            End If
            ' With only row 1 filled, total is also shown as "/" and disabled. It stays enabled
            ' when at least one of rows 2 and 3 is present.
            If trd1 = 0 And trh1 = 0 Then
                zc3.total.Text = "/"
                zc3.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x"
            ' beside both operands; for example, 10 gives "10 x". Blanked rows keep their m labels
            ' unchanged.
            If chiffremultiple = 1 Then
                zc3.m1.Text = nombrechiffre & " x"
                zc3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    zc3.m3.Text = nombrechiffre & " x"
                    zc3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    zc3.m5.Text = nombrechiffre & " x"
                    zc3.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Scenario 2 is tried only when no left anchor was found. It looks for an anchor about 30
        ' px to the right of the piece, tested on that anchor's g side with colours 3 or 4,
        ' mirroring scenario 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 260, Top 100 and a drop at Left 225, Top
                                ' 104 give 225 - 230 = -5 and 104 - 100 = 4. Both are inside ±10,
                                ' so the piece snaps to Left 230, Top 100.
                                If (triangle26_1.Top - ctrl.Top <= 10 And triangle26_1.Top - ctrl.Top >= -10 And triangle26_1.Left - (ctrl.Left - 30) <= 10 And triangle26_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_1.Top = ctrl.Top
                                        triangle26_1.Left = ctrl.Left - 30
                                        triangle26_1.Enabled = False
                                        ' trg2 = 1 opens this scenario's neighbour checks and
                                        ' form, and keeps scenario 3 from running.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With a right anchor the left side is checked next. A locked triangle exactly 30 px
            ' to the left on the same row must show colour 2 or 4 on its d side, and its value
            ' becomes chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle26_1.Left - 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour check as in scenario 1. It writes the same chiffre4h, so row 3
            ' again pairs it with chiffre1b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle26_1.Top + 53 = ctrl3.Top And triangle26_1.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap cancellation as in scenario 1, now against the position chosen in
            ' this scenario. It also runs when no right anchor matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle26_1" Then
                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for scenario 2. Row 1 pairs the right anchor's chiffre2g with chiffre1d
            ' (5), row 2 pairs chiffre3d with chiffre1g (8), and row 3 pairs chiffre4h with
            ' chiffre1b (4).
            If trg2 = 1 Then
                Dim zc3 As New calculseul
                zc3.Show()
                ' Operand ordering follows the scenario 1 rules: larger first for operations 2 and
                ' 4, random order for 3.
                If operation = 1 Then
                    zc3.chiffre1.Text = chiffre2g
                    zc3.chiffre2.Text = chiffre1d
                    zc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        zc3.chiffre1.Text = chiffre2g
                        zc3.chiffre2.Text = chiffre1d
                    Else
                        zc3.chiffre1.Text = chiffre1d
                        zc3.chiffre2.Text = chiffre2g
                    End If
                    zc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        zc3.chiffre1.Text = chiffre2g
                        zc3.chiffre2.Text = chiffre1d
                    Else
                        zc3.chiffre1.Text = chiffre1d
                        zc3.chiffre2.Text = chiffre2g
                    End If
                    zc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        zc3.chiffre1.Text = chiffre2g
                        zc3.chiffre2.Text = chiffre1d
                    Else
                        zc3.chiffre1.Text = chiffre1d
                        zc3.chiffre2.Text = chiffre2g
                    End If
                    zc3.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        zc3.chiffre3.Text = chiffre3d
                        zc3.chiffre4.Text = chiffre1g
                        zc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            zc3.chiffre3.Text = chiffre3d
                            zc3.chiffre4.Text = chiffre1g
                        Else
                            zc3.chiffre3.Text = chiffre1g
                            zc3.chiffre4.Text = chiffre3d
                        End If
                        zc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            zc3.chiffre3.Text = chiffre3d
                            zc3.chiffre4.Text = chiffre1g
                        Else
                            zc3.chiffre3.Text = chiffre1g
                            zc3.chiffre4.Text = chiffre3d
                        End If
                        zc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            zc3.chiffre3.Text = chiffre3d
                            zc3.chiffre4.Text = chiffre1g
                        Else
                            zc3.chiffre3.Text = chiffre1g
                            zc3.chiffre4.Text = chiffre3d
                        End If
                        zc3.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        zc3.chiffre5.Text = chiffre4h
                        zc3.chiffre6.Text = chiffre1b
                        zc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            zc3.chiffre5.Text = chiffre4h
                            zc3.chiffre6.Text = chiffre1b
                        Else
                            zc3.chiffre5.Text = chiffre1b
                            zc3.chiffre6.Text = chiffre4h
                        End If
                        zc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            zc3.chiffre5.Text = chiffre4h
                            zc3.chiffre6.Text = chiffre1b
                        Else
                            zc3.chiffre5.Text = chiffre1b
                            zc3.chiffre6.Text = chiffre4h
                        End If
                        zc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            zc3.chiffre5.Text = chiffre4h
                            zc3.chiffre6.Text = chiffre1b
                        Else
                            zc3.chiffre5.Text = chiffre1b
                            zc3.chiffre6.Text = chiffre4h
                        End If
                        zc3.signe3.Text = ":"
                    End If
                End If
                ' Blanking and multiplier labels work as in scenario 1, driven here by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    zc3.chiffre3.Text = "/"
                    zc3.chiffre4.Text = "/"
                    zc3.resultat2.Text = "/"
                    zc3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    zc3.chiffre5.Text = "/"
                    zc3.chiffre6.Text = "/"
                    zc3.resultat3.Text = "/"
                    zc3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    zc3.total.Text = "/"
                    zc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    zc3.m1.Text = nombrechiffre & " x"
                    zc3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        zc3.m3.Text = nombrechiffre & " x"
                        zc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        zc3.m5.Text = nombrechiffre & " x"
                        zc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        ' Scenario 3 is tried only when neither side anchor matched. It looks for an anchor
        ' directly below, with the piece about 53 px above it and within ±10 px horizontally.
        ' Colours 1 or 4 on the anchor's h side accept it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test needs piece.Top - anchor.Top + 53 and the Left
                                ' difference both within ±10. Example: anchor at Top 153, Left 230
                                ' and a drop at Top 108, Left 233 give 108 - 153 + 53 = 8 and 3.
                                ' The piece snaps to Top 100, Left 230.
                                If (triangle26_1.Top - ctrl.Top + 53 <= 10 And triangle26_1.Top - ctrl.Top + 53 >= -10 And triangle26_1.Left - ctrl.Left <= 10 And triangle26_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle26_1.Top = ctrl.Top - 53
                                        triangle26_1.Left = ctrl.Left
                                        triangle26_1.Enabled = False
                                        ' trg3 = 1 opens the side-neighbour scans and the form of
                                        ' this scenario.
                                        trg3 = 1
                                    Else
                                        triangle26_1.Top = triangle26_2.Top
                                        triangle26_1.Left = triangle26_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours after a lower anchor. A locked triangle exactly 30 px to the left
            ' supplies chiffre3d (colour 2 or 4 on d). The next scan checks one exactly 30 px to
            ' the right for chiffre3g (colour 3 or 4 on g). Both matches set trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle26_1.Left - 30 = ctrl2.Left And triangle26_1.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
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
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle26_1.Left + 30 = ctrl3.Left And triangle26_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle26_1.Top = triangle26_2.Top
                                            triangle26_1.Left = triangle26_2.Left
                                            triangle26_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap cancellation against the position reached in scenario 3, or against the raw
            ' drop when nothing matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle26_1.Top = ctrl4.Top And triangle26_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle26_1" Then
                                    triangle26_1.Enabled = True
                                    triangle26_1.Top = triangle26_2.Top
                                    triangle26_1.Left = triangle26_2.Left
                                    triangle26_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the lower anchor's chiffre2h with chiffre1b (4). Row 2 uses chiffre3d
            ' with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                Dim zc3 As New calculseul
                zc3.Show()
                If operation = 1 Then
                    zc3.chiffre1.Text = chiffre2h
                    zc3.chiffre2.Text = chiffre1b
                    zc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        zc3.chiffre1.Text = chiffre2h
                        zc3.chiffre2.Text = chiffre1b
                    Else
                        zc3.chiffre1.Text = chiffre1b
                        zc3.chiffre2.Text = chiffre2h
                    End If
                    zc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        zc3.chiffre1.Text = chiffre2h
                        zc3.chiffre2.Text = chiffre1b
                    Else
                        zc3.chiffre1.Text = chiffre1b
                        zc3.chiffre2.Text = chiffre2h
                    End If
                    zc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        zc3.chiffre1.Text = chiffre2h
                        zc3.chiffre2.Text = chiffre1b
                    Else
                        zc3.chiffre1.Text = chiffre1b
                        zc3.chiffre2.Text = chiffre2h
                    End If
                    zc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        zc3.chiffre3.Text = chiffre3d
                        zc3.chiffre4.Text = chiffre1g
                        zc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            zc3.chiffre3.Text = chiffre3d
                            zc3.chiffre4.Text = chiffre1g
                        Else
                            zc3.chiffre3.Text = chiffre1g
                            zc3.chiffre4.Text = chiffre3d
                        End If
                        zc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            zc3.chiffre3.Text = chiffre3d
                            zc3.chiffre4.Text = chiffre1g
                        Else
                            zc3.chiffre3.Text = chiffre1g
                            zc3.chiffre4.Text = chiffre3d
                        End If
                        zc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            zc3.chiffre3.Text = chiffre3d
                            zc3.chiffre4.Text = chiffre1g
                        Else
                            zc3.chiffre3.Text = chiffre1g
                            zc3.chiffre4.Text = chiffre3d
                        End If
                        zc3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        zc3.chiffre5.Text = chiffre4h
                        zc3.chiffre6.Text = chiffre1b
                        zc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            zc3.chiffre5.Text = chiffre4h
                            zc3.chiffre6.Text = chiffre1b
                        Else
                            zc3.chiffre5.Text = chiffre1b
                            zc3.chiffre6.Text = chiffre4h
                        End If
                        zc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            zc3.chiffre5.Text = chiffre4h
                            zc3.chiffre6.Text = chiffre1b
                        Else
                            zc3.chiffre5.Text = chiffre1b
                            zc3.chiffre6.Text = chiffre4h
                        End If
                        zc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            zc3.chiffre5.Text = chiffre4h
                            zc3.chiffre6.Text = chiffre1b
                        Else
                            zc3.chiffre5.Text = chiffre1b
                            zc3.chiffre6.Text = chiffre4h
                        End If
                        zc3.signe3.Text = ":"
                    End If
                End If
                ' Blanking and multiplier labels work as in the other scenarios, driven here by
                ' trd3 and trh3.
                If trd3 = 0 Then
                    zc3.chiffre3.Text = "/"
                    zc3.chiffre4.Text = "/"
                    zc3.resultat2.Text = "/"
                    zc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    zc3.chiffre5.Text = "/"
                    zc3.chiffre6.Text = "/"
                    zc3.resultat3.Text = "/"
                    zc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    zc3.total.Text = "/"
                    zc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    zc3.m1.Text = nombrechiffre & " x"
                    zc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        zc3.m3.Text = nombrechiffre & " x"
                        zc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        zc3.m5.Text = nombrechiffre & " x"
                        zc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'incrémenter compteurtriangle pour préparer le dernier triangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter grows only when some scenario found its anchor and no rejection or
            ' overlap ended the handler earlier. The new value is copied into compteur's Text.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no anchor matched in any scenario, the piece is sent back to triangle26_2's position,
        ' so a drop in empty space never stays where it landed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_1.Top = triangle26_2.Top
            triangle26_1.Left = triangle26_2.Left
        End If

    End Sub


End Class
