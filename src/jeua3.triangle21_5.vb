' Handles the release of the draggable piece triangle21_5 on Panel1. It tries to lock the piece
' beside a piece already placed, checks the other edges the piece now touches, and opens a
' calculseul form that pairs the values on each touching pair of edges. Three anchoring attempts
' run in order: a placed piece to the left, then to the right, then below. Each later attempt runs
' only when the earlier ones found nothing. Data passes through form-level fields: couleur1 is set
' before couleur_triangle and couleur is read after it, and chiffre is set before chiffrage and
' chiffreg, chiffred or chiffreh is read after it. A colour mismatch or an overlap sends the piece
' back to triangle21_2's position and ends the handler, and a successful anchor adds one to
' compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle21_5. The left button and any button other
    ''' than 2 go on to the placement checks. The placement result lives only in triangle21_5's
    ''' position and Enabled state, the flags below and the calculseul form it may open.
    ''' </summary>
    Private Sub triangle21_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_5.MouseUpEvent
        ' The right button swaps in triangle21_6 and raises it above the others. The rest of the
        ' handler does not run for triangle21_5.
        If e.button = 2 Then
            triangle21_5.Visible = False
            triangle21_6.Visible = True
            triangle21_6.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown. Any button other than 1 or 2 reaches the
        ' placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record, for each anchoring attempt (1 = anchor on the left, 2 = on the
        ' right, 3 = below), whether the anchor (trg), a side neighbour (trd) and a neighbour
        ' below (trh) matched. They must start at 0 on every release, because the branch choices,
        ' the blank rows of the form and the final counter test all read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are fixed values for this piece's three edges: chiffre1g for the left edge,
        ' chiffre1d for the right edge and chiffre1b for the bottom edge. In the form, each one is
        ' paired with the value chiffrage returns for the neighbour edge that touches it.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1b = 5
        'verif triangle g haut
        For a = 1 To 61
            ' This is the first anchoring attempt. Names are built as triangle{a}_{b}, with a from
            ' 1 to 61 and b in 2, 4 and 6. The second index is always even, so triangle21_5 can
            ' never match itself here.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each built name is found by scanning every control in Panel1, so this block
                ' makes 183 full passes over the panel. Names with no matching control are skipped
                ' silently.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. The Top test also limits anchors
                        ' to pieces whose top lies more than one triangle1_1 height above socle1.
                        ' The side and lower neighbour searches that follow have no such height
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'triangle non utilisé

                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle14_4 yields "coul14_4d". The code sets couleur1 before
                            ' calling couleur_triangle and reads couleur right after, so this
                            ' order must be kept. The "d" suffix names the anchor's right edge,
                            ' which faces this piece's left edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the spot 30 pixels
                            ' right of the anchor. Example: an anchor at Left 100, Top 200 and a
                            ' drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5.
                            ' Both are in range, so the piece moves to Left 130, Top 200.
                            If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left + 30) <= 10 And triangle21_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' For this edge, colour codes 3 and 4 are accepted. Any other code
                                ' rejects the drop at once.
                                If couleur = 3 Or couleur = 4 Then 'si GAUCHE
                                    ' chiffrage follows the same pattern as couleur_triangle:
                                    ' chiffre is set first and the result is read from chiffred.
                                    ' chiffred is stored in chiffre2d before a later chiffrage
                                    ' call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is needed because the side and
                                    ' lower neighbour checks below compare positions with = and no
                                    ' tolerance. Disabling the piece marks it as placed, in the
                                    ' same sense these searches use for the other pieces.
                                    triangle21_5.Top = ctrl.Top
                                    triangle21_5.Left = ctrl.Left + 30
                                    triangle21_5.Enabled = False
                                    ' The scan does not stop here; every remaining name is still
                                    ' checked. A later match would replace the position and
                                    ' chiffre2d set now.
                                    trg1 = 1

                                Else
                                    ' On rejection, the piece returns to triangle21_2's position
                                    ' and the handler ends. No form opens and the counter is
                                    ' unchanged.
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next

        'verif triangle d HAUT
        If trg1 = 1 Then
            ' This runs only after a left anchor. It looks for a placed piece exactly 30 pixels to
            ' the right at the same Top, whose left edge ("g") meets this piece's right edge.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'triangle non utilisé

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The comparison is exact, so a neighbour off by even one pixel is
                                ' ignored rather than rejected.
                                If triangle21_5.Left + 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted for a left edge. On a mismatch
                                    ' the piece is re-enabled, because the anchor step disabled
                                    ' it, then sent back, and the handler ends.
                                    If couleur = 1 Or couleur = 4 Then 'si GAUCHE
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g later fills the second row of the form,
                                        ' against chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next
        End If

        If trg1 = 1 Then
            'verif triangle h 
            For f = 1 To 61
                ' This looks for a placed piece whose top is exactly 53 pixels below this piece's
                ' top at the same Left. That piece's top edge ("h") faces this piece's bottom
                ' edge, and codes 2 and 4 are accepted for it.
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then 'si GAUCHE
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h later fills the third row of the form, against
                                        ' chiffre1b. A mismatch below re-enables the piece and
                                        ' sends it back, just as on the side check.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        triangle21_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next
        End If

        ' This overlap guard runs whatever the anchor result was. It checks names with an odd
        ' second index (1, 3 or 5). If another disabled one sits at exactly the same Top and Left,
        ' this piece is re-enabled and sent back, and the handler ends before any form opens.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle21_5 itself. Once snapped and
                            ' disabled, the piece would otherwise always match its own position.
                            If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                triangle21_5.Enabled = True
                                triangle21_5.Top = triangle21_2.Top
                                triangle21_5.Left = triangle21_2.Left
                                triangle21_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next

        ' A new calculseul form is created and shown for every successful left anchor, and its
        ' fields are filled after Show. Row 1 always holds the anchor pair: the left neighbour's
        ' chiffre2d and this piece's chiffre1g.
        If trg1 = 1 Then
            Dim calculseul2 As New calculseul
            calculseul2.Show()
            ' operation picks the sign. With 1 the values are added in a fixed order, with 2 and 4
            ' the larger value comes first, and with 3 the order is random. Example for 2:
            ' chiffre2d 3 and chiffre1g 7 give 7 - 3.
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The > test puts the larger value first. Equal values take the Else branch, which
                ' shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. The ":" sign is only
                ' displayed; no quotient is computed here.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs chiffre3g with
            ' chiffre1d under the same rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when the neighbour below matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre5.Text = chiffre4h
                    calculseul2.chiffre6.Text = chiffre1b
                    calculseul2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                    Else
                        calculseul2.chiffre5.Text = chiffre1b
                        calculseul2.chiffre6.Text = chiffre4h
                    End If
                    calculseul2.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                    Else
                        calculseul2.chiffre5.Text = chiffre1b
                        calculseul2.chiffre6.Text = chiffre4h
                    End If
                    calculseul2.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                    Else
                        calculseul2.chiffre5.Text = chiffre1b
                        calculseul2.chiffre6.Text = chiffre4h
                    End If
                    calculseul2.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operands and the result, and its
            ' result field is disabled.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"
                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                calculseul2.chiffre5.Text = "/"

                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If
            ' The total field is disabled only when the anchor row is the only row filled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled operand gets a prefix label made of
            ' nombrechiffre followed by " x". m1 and m2 always get it; m3 to m6 get it only for
            ' rows that matched.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"

                End If
            End If

        End If
        'verif triangle db GAUCHE
        If trg1 = 0 Then
            ' This is the second anchoring attempt, reached only when no left anchor was found. It
            ' looks for a placed piece just to the right, with the same 10-pixel tolerance around
            ' the spot 30 pixels left of that piece. The anchor's left edge ("g", codes 1 or 4)
            ' meets this piece's right edge.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'triangle non utilisé

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 120 and a drop at Left 165,
                                ' Top 128 give 165 - 170 = -5 and 128 - 120 = 8. Both are in
                                ' range, so the piece snaps to Left 170, Top 120.
                                If triangle21_5.Top - ctrl.Top <= 10 And triangle21_5.Top - ctrl.Top >= -10 And triangle21_5.Left - (ctrl.Left - 30) <= 10 And triangle21_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then 'si GAUCHE
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        ' The snap puts the piece exactly 30 pixels left of the
                                        ' anchor, which the exact side and lower checks below rely
                                        ' on.
                                        triangle21_5.Top = ctrl.Top
                                        triangle21_5.Left = ctrl.Left - 30
                                        triangle21_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next

            ' With a right anchor, the side neighbour to check is on the left. It must be exactly
            ' 30 pixels to the left at the same Top, and its right edge ("d", codes 3 or 4) is
            ' paired with chiffre1g in row 2.
            If trg2 = 1 Then
                'verif triangle d 
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'triangle non utilisé           
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'si GAUCHE
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next
            End If
            ' The lower neighbour check is the same as after a left anchor and also writes
            ' chiffre4h, here flagged by trh2.
            If trg2 = 1 Then
                'verif triangle h 
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle21_5.Top + 53 = ctrl3.Top And triangle21_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then 'si GAUCHE
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next
            End If

            ' This is the same overlap guard as before, repeated for the right-anchor path. It
            ' again runs before the form is created.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next

            ' Row 1 now pairs the right anchor's chiffre2g with chiffre1d. Row 2 pairs the left
            ' neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, all
            ' under the same sign and ordering rules.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g 4 and chiffre1d 2 show 4 - 2 for subtraction and 4 : 2
                    ' for division. With chiffre2g 1 the order flips to 2 - 1.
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
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Blank rows and the total are handled as in the first path, using trd2 and trh2.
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

        'verif triangle b DROIT
        If trg1 = 0 And trg2 = 0 Then
            ' This is the third attempt, run only when neither side anchor matched. It looks for a
            ' placed piece below this one.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then 'triangle non utilisé

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 to the Top difference makes the test pass when the
                                ' piece sits within 10 pixels of 53 pixels above the anchor.
                                ' Example: anchor Top 300 and piece Top 244 give 244 - 300 + 53 =
                                ' -3, so the piece snaps to Top 247 at the anchor's Left.
                                If triangle21_5.Top - ctrl.Top + 53 <= 10 And triangle21_5.Top - ctrl.Top + 53 >= -10 And triangle21_5.Left - ctrl.Left <= 10 And triangle21_5.Left - ctrl.Left >= -10 Then

                                    ' The anchor's top edge ("h") must carry code 2 or 4.
                                    ' chiffre2h is then paired with this piece's chiffre1b in row
                                    ' 1.
                                    If couleur = 2 Or couleur = 4 Then 'si GAUCHE
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Placing the piece exactly 53 pixels above the anchor
                                        ' lets the exact side checks that follow find neighbours
                                        ' at the same Top.
                                        triangle21_5.Top = ctrl.Top - 53
                                        triangle21_5.Left = ctrl.Left
                                        triangle21_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_5.Top = triangle21_2.Top
                                        triangle21_5.Left = triangle21_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next

            ' After an anchor below, the side neighbour on the left (right edge "d", codes 3 or 4)
            ' gives chiffre3d.
            If trg3 = 1 Then

                'verif triangle d 
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'triangle non utilisé
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle21_5.Left - 30 = ctrl2.Left And triangle21_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'si GAUCHE
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next
            End If
            ' The side neighbour on the right (left edge "g", codes 1 or 4) gives chiffre3g and
            ' sets the same trd3 flag as the left neighbour.
            If trg3 = 1 Then
                'verif triangle g
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'triangle non utilisé
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle21_5.Left + 30 = ctrl3.Left And triangle21_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'si GAUCHE
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle21_5.Top = triangle21_2.Top
                                            triangle21_5.Left = triangle21_2.Left
                                            triangle21_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next
            End If

            ' This is the same overlap guard, repeated for the lower-anchor path.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_5.Top = ctrl4.Top And triangle21_5.Left = ctrl4.Left And ctrl4.Name <> "triangle21_5" Then
                                    triangle21_5.Enabled = True
                                    triangle21_5.Top = triangle21_2.Top
                                    triangle21_5.Left = triangle21_2.Left
                                    triangle21_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next

            ' This form is filled the same way as in the other paths. Row 1 pairs chiffre2h with
            ' chiffre1b, and the row 2 operands are drawn from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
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
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Rows and the total are blanked with "/" and disabled by the same rules, using
                ' trd3 and trh3.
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

        ' Each successful anchor, whichever attempt found it, adds one to compteurtriangle, which
        ' is then shown in compteur. Every early Exit Sub path skips this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

        ' With no anchor found, the piece goes back to triangle21_2's position. No form opens and
        ' the counter is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle21_5.Top = triangle21_2.Top
            triangle21_5.Left = triangle21_2.Left

        End If
    End Sub


End Class
