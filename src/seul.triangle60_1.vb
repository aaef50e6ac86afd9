' Handles the drop of the draggable piece triangle60_1 onto a board of triangle controls in
' Panel1. The code treats a disabled triangle as one already laid on the board. On a drop it tries
' three anchor positions in a fixed order: an anchor on its left, then one on its right, then one
' below it. Each anchor must sit within 10 px and show an accepted edge couleur; the piece then
' snaps onto an exact 30 px or 53 px grid offset, and its other neighbours are looked up at exact
' offsets. A successful drop opens a calculseul window with one arithmetic row per touching edge
' and increments the piece counter. State passes through form-level fields: couleur1 must be set
' before couleur_triangle, after which couleur is tested, and chiffre must be set before
' chiffrage, after which chiffred, chiffreg or chiffreh is read.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle60_1. The right button only swaps the
    ''' visible piece. Any other button runs the placement logic, where the first anchor step that
    ''' succeeds skips the later steps through the trg flags. Every rejection sends triangle60_1
    ''' back to the position of triangle60_2 and leaves with Exit Sub, so no window opens and the
    ''' counter does not change.
    ''' </summary>
    Private Sub triangle60_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_1.MouseUpEvent

        ' Button 2 (right) makes no placement attempt. It hides triangle60_1, shows triangle60_2
        ' on top and exits before any flag or board field is touched.
        If e.button = 2 Then
            triangle60_1.Visible = False
            triangle60_2.Visible = True
            triangle60_2.BringToFront()
            Exit Sub
        End If

        ' Button 1 (left) ends the drag tracked by _mouseDown. Other buttons skip this step but
        ' still go through the placement below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The flags are cleared on every drop. trgN records that the anchor of step N matched, and
        ' trdN and trhN record the side and lower neighbours. Later blocks read these flags to
        ' decide which searches run and which calculseul rows get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the edge values of triangle60_1: 2 on its left edge (g), 7 on its right edge
        ' (d), 5 on its bottom edge (b). Each one is paired with the value on the touching edge of
        ' a neighbour; for example, a left neighbour's right-edge value goes with 2.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1b = 5

        '------------------------------- Etape 1 ----------------------------------------
        'triangle de gauche           
        For a = 1 To 61
            ' Only names with an even suffix (_2, _4, _6) are anchor candidates. That gives 61 x 3
            ' = 183 names, and each name is compared against every control in Panel1.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be placed (disabled). Its Top must also be more
                        ' than one triangle1_1 height above socle1's Top, so pieces in the bottom
                        ' band never serve as anchors in any of the three steps.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
                            ' "triangle12_4" gives "coul12_4d". The trailing d names the anchor's
                            ' right edge, which is the edge touching triangle60_1's left edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The piece must land within 10 px of the spot 30 px right of the
                            ' anchor at the same Top. Example: anchor at Left 100, Top 200, drop
                            ' at Left 138, Top 205: 138 - 130 = 8 and 205 - 200 = 5, both within
                            ' range, so the piece snaps to Left 130, Top 200.
                            If (triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10 And triangle60_1.Left - (ctrl.Left + 30) <= 10 And triangle60_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's right edge accepts any couleur from 1 to 4. Any
                                ' other value rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same "coul…d" name as couleur1 so that
                                    ' chiffrage fills chiffred for this edge. The value is copied
                                    ' to chiffre2d before the next lookup overwrites it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the later neighbour checks
                                    ' use exact equality (Left ± 30, Top + 53). Disabling the
                                    ' piece marks it placed, and trg1 = 1 skips steps 2 and 3.
                                    triangle60_1.Top = ctrl.Top
                                    triangle60_1.Left = ctrl.Left + 30
                                    triangle60_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The anchor's edge did not match, so the piece returns to
                                    ' triangle60_2's spot and the handler ends without counting
                                    ' the drop.
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'triangle du millieu
        If trg1 = 1 Then
            ' This runs only after a left anchor matched. It looks for a placed triangle exactly
            ' 30 px to the right on the same Top, with no tolerance and no socle filter.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix g names the neighbour's left edge, which touches
                                ' triangle60_1's right edge.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle60_1.Left + 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top) Then
                                    ' The neighbour's left edge accepts only couleur 3 or 4. A
                                    ' mismatch cancels the whole drop even though the left anchor
                                    ' fitted. Enabled is set back to True so the piece is no
                                    ' longer treated as placed and can be dragged again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d (7) in row 2 of
                                        ' the calculation window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle du haut
        If trg1 = 1 Then
            ' Looks for a placed triangle whose Top is exactly 53 px greater on the same Left,
            ' i.e. the neighbour touching triangle60_1's bottom edge.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The suffix h names the neighbour's edge that touches
                                ' triangle60_1's bottom edge (b).
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If (triangle60_1.Top + 53 = ctrl3.Top And triangle60_1.Left = ctrl3.Left) Then
                                    ' This edge accepts only couleur 2 or 4. Any other value
                                    ' cancels the drop the same way as a side mismatch.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h is later paired with chiffre1b (5) in row 3.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '----------------------------- les panneaux -----------------------------
        For h = 1 To 61
            ' Names with an odd suffix (_1, _3, _5) are never anchors, but they still occupy
            ' cells. If a disabled one sits exactly where triangle60_1 snapped, the drop is
            ' refused. The name test excludes triangle60_1 itself, which carries an odd suffix and
            ' is disabled after snapping, so it would otherwise always collide with itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This check runs after the neighbour searches but before the window
                            ' and the counter, so an occupied cell cancels everything. The flags
                            ' set above stay set, but Exit Sub keeps them from being used.
                            If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                triangle60_1.Enabled = True
                                triangle60_1.Top = triangle60_2.Top
                                triangle60_1.Left = triangle60_2.Left
                                triangle60_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '----------------------------- calculseul ----------------------------- 

        If trg1 = 1 Then
            ' Each successful drop opens its own calculseul window. Enabling Timer2 and writing
            ' "1" into valide happen on every successful placement in all three steps.
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the operator: 1 gives +, 2 gives -, 3 gives x, 4 gives :. Any
            ' other value leaves row 1's operand and sign labels untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. Example: chiffre2d 3 and chiffre1g 2
                ' give "3 - 2"; chiffre2d 1 gives "2 - 1". The displayed difference is therefore
                ' never negative.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2 with about equal odds. Randomize reseeds the
                ' generator before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, so the dividend shown
                ' is never smaller than the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour matched. It pairs that neighbour's
            ' left-edge value chiffre3g with this piece's right-edge value 7, using the same
            ' operator rules as row 1.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 is filled only when a lower neighbour matched. It pairs chiffre4h with this
            ' piece's bottom value 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and answer, and its answer box is
            ' disabled so it cannot be filled in.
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
            ' The total is disabled only when both extra rows are missing; a single row of work
            ' needs no total.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand label of an active row is prefixed with
            ' nombrechiffre & " x". For example, nombrechiffre 3 gives "3 x". Labels of rows
            ' without a neighbour stay unchanged.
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

        '------------------- triangles couleurs------------------------
        If trg1 = 0 Then
            '------------------------------------ Etape 2 2eme triangle -----------------------------------------      
            '---------------------- triangle 1 --------------------
            For a = 1 To 61
                ' Step 2 runs only when no left anchor matched. It looks for an anchor on the
                ' right, with triangle60_1 resting 30 px to its left.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix g names the anchor's left edge, which touches
                                ' triangle60_1's right edge (value 7).
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Same 10 px tolerance as step 1, but the target is 30 px left of
                                ' the anchor. Example: anchor at Left 100, Top 200, drop at Left
                                ' 64, Top 195 snaps to Left 70, Top 200.
                                If (triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10 And triangle60_1.Left - (ctrl.Left - 30) <= 10 And triangle60_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's left edge accepts only couleur 3 or 4, the same
                                    ' rule as a left edge in step 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g will pair with chiffre1d (7) in row 1. gauche
                                        ' = 1 is set only on this branch.
                                        chiffre2g = chiffreg
                                        triangle60_1.Top = ctrl.Top
                                        triangle60_1.Left = ctrl.Left - 30
                                        triangle60_1.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Rejection restores triangle60_2's position and ends the
                                        ' handler before any window or counter update.
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '----------------------- triangle 2------------------------

            If trg2 = 1 Then
                ' Looks for a placed triangle exactly 30 px to the left on the same Top. Its right
                ' edge (d) touches triangle60_1's left edge (value 2).
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle60_1.Left - 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d pairs with chiffre1g (2) in row 2. Any
                                            ' couleur from 1 to 4 is accepted on a right edge.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle du haut
            If trg2 = 1 Then
                ' The lower neighbour search is the same as in step 1 and writes the same
                ' chiffre4h field.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle60_1.Top + 53 = ctrl3.Top And triangle60_1.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '----------------------------- les panneaux -----------------------------
            For h = 1 To 61
                ' Same occupancy check as in step 1. A disabled odd-suffixed triangle at the
                ' snapped spot cancels the drop.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------calculseul ----------------------------
            If trg2 = 1 Then
                ' The window mirrors step 1 with the sides swapped. Row 1 is the anchor's value
                ' against 7, row 2 the left neighbour's value against 2, row 3 the lower
                ' neighbour's value against 5.
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction. Example: chiffre2g 4 against 7 gives "7
                    ' - 4".
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The operand order is randomised for multiplication, as in step 1.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Division follows the same larger-first rule.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' Row 2 is filled only when a left neighbour matched.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 is filled only when a lower neighbour matched.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows without a neighbour are blanked with "/" and their answer boxes disabled,
                ' exactly as in step 1.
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
                ' Operand labels get the nombrechiffre prefix only for active rows.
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

        '--------------------- triangle 3 -------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Step 3 runs only when neither side anchor matched. It looks for an anchor below,
            ' with triangle60_1 resting 53 px above it.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix h names the anchor's top edge, which touches
                                ' triangle60_1's bottom edge (value 5).
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test reads Top - anchorTop + 53 within ±10. Example: anchor
                                ' Top 300, drop Top 250: 250 - 300 + 53 = 3, in range, so the
                                ' piece snaps to Top 247 at the anchor's Left.
                                If (triangle60_1.Top - ctrl.Top + 53 <= 10 And triangle60_1.Top - ctrl.Top + 53 >= -10 And triangle60_1.Left - ctrl.Left <= 10 And triangle60_1.Left - ctrl.Left >= -10) Then
                                    ' This edge accepts only couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre2h pairs with chiffre1b (5) in row 1.
                                        chiffre2h = chiffreh
                                        triangle60_1.Top = ctrl.Top - 53
                                        triangle60_1.Left = ctrl.Left
                                        triangle60_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' Looks for a left neighbour exactly 30 px to the left. Its right edge (d) accepts
                ' any couleur from 1 to 4 and fills chiffre3d.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle60_1.Left - 30 = ctrl2.Left And triangle60_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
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
                ' Looks for a right neighbour exactly 30 px to the right. It touches at its left
                ' edge (g), accepts couleur 3 or 4, and records a match in chiffre3g and trd3.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle60_1.Left + 30 = ctrl3.Left And triangle60_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '----------------------------- les panneaux -----------------------------
            For h = 1 To 61
                ' Same occupancy check, run after the snap of step 3.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_1.Top = ctrl4.Top And triangle60_1.Left = ctrl4.Left And ctrl4.Name <> "triangle60_1" Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '-----------------------calculseul ----------------------------
            If trg3 = 1 Then
                ' Row 1 pairs the lower anchor's value chiffre2h with the bottom value 5, using
                ' the same operator rules.
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for multiplication.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Larger value first for division.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with 2 and is filled only when trd3 is set.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row 3 is filled only when trh3 is set.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Inactive rows get "/" placeholders and disabled answer boxes.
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
                ' Operand labels get the nombrechiffre prefix only for active rows.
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

        ' The counter rises by one only for a drop that snapped and was not cancelled, since every
        ' cancellation left through Exit Sub. Example: compteurtriangle 4 becomes 5 and is shown
        ' in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was within range in any step, so the piece returns to triangle60_2's spot.
        ' Enabled is not touched here because it was never set to False on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_1.Top = triangle60_2.Top
            triangle60_1.Left = triangle60_2.Left
        End If
    End Sub
End Class
